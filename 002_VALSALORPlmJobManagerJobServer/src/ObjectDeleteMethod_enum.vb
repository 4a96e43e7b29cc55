''' <summary>
''' M0 to M6 take 0 to 6, matching their prefixes.
''' </summary>
Public Enum ObjectDeleteMethod_enum
    M0_NON '_NotUsed
    M1_PDS '_del_by_Prim_Ds_List
    M2_PDA '_del_by_Prim_Ds_Attach
    M3_DSS '_del_by_DsSelof_IR_list
    M4_IRS '_del_by_IR_list
    M5_ITM '_del_by_Item_list
    M6_OID '_del_by_OidList
End Enum
