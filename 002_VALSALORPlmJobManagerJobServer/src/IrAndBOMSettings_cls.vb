' Holds the IrRevLatestRule and BOMPreciseRule enum selections as a plain pair with no logic.
Imports System.Xml.Serialization
Imports VALSALOR.Tools.OrderedPropertyGrid

Public Class IrAndBOMSettings_cls

  Public Property IrRevLatestRule As IrRevLatestRules_enum

  Public Property BOMPreciseRule As BOMPreciseRule_enum

End Class
