''' <summary>
''' Each column gets its own power of two from 1 to 2048, so several columns can be ORed into one
''' value; unknown is 0.
''' </summary>
Public Enum ObjectsSelectionFromDataColume_enum
    unknown = 0
    Id = 1
    ObjectId = 2
    ObjectName = 4
    ObjectFs_NE = 8
    ObjectCliName = 16
    ObjectClass = 32
    ObjectPuid = 64
    ProcessPacketName = 128
    ProcessOnComputer = 256
    ProcessResultCode = 512
    ProcessResultMsg = 1024
    ProcessResultExtendedData = 2048
End Enum
