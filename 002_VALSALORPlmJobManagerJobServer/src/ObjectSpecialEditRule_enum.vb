''' <summary>
''' Numbered 0 to 7 in declaration order with NoSpecRule as 0; inserting a member shifts the numbers
''' of those after it, so stored values would then read as different rules.
''' </summary>
Public Enum ObjectSpecialEditRule_enum
    ''' <summary>
    ''' typical job setting is : find by SiteBusinessObjectName, find by ItemID..
    ''' let it empty for all the others
    ''' </summary>
    ''' <remarks></remarks>
    NoSpecRule

    ''' <summary>
    ''' Serach Attributes by  object by type and status
    ''' check only Ugmaster, get datasets of it
    ''' </summary>
    UgMaster_Of_Ir

    ''' <summary>
    ''' find Ugmaster of ds to update status node
    ''' like IR_UG_Master_Status_DS_Link.parts
    ''' </summary>
    DS_of_IR_viaObjectID

    ''' <summary>
    ''' find Ugmaster of ds to update status node
    ''' like IR_UG_Master_Status_DS_Link.part_neutrals
    ''' </summary>
    DS_of_IR_viaObjectType_UGMASTER

    ''' <summary>
    ''' find DS of IR to update status node
    ''' like Item.pstruck
    ''' </summary>
    ObjectfindBy_FromSiteClassObjectName

    SetPStateTo_IR_And_DS

    SetPStateTo_All_DS_Off_UGMASTER

    SetPStateTo_UgMaster_Off_DS

End Enum
