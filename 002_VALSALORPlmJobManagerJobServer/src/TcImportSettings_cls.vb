' Holds the import switches. The constructor calls ResetToDefaultValue, which sets all three
' Boolean flags to False and IrSearchMethode to IrsAll, so new and reset instances start the same
' way.
Imports System.Xml.Serialization
Imports VALSALOR.Tools.OrderedPropertyGrid

Public Class TcImportSettings_cls


#Region "Constructor"

  Public Sub New()
    Me.ResetToDefaultValue()
  End Sub

  Public Sub ResetToDefaultValue()
    Me.ObjectFs_DPNE_doImport = False
    Me.ObjectFs_NE_doImport = False
    Me.ImportApWithCompCound0AsSp = False
    Me.IrSearchMethode = IrSearchMethode_enum.IrsAll
  End Sub

#End Region

#Region "Properties"

  Public Property IrSearchMethode As IrSearchMethode_enum

  Public Property ObjectFs_DPNE_doImport As Boolean

  Public Property ObjectFs_NE_doImport As Boolean

  Public Property ImportApWithCompCound0AsSp As Boolean

#End Region

End Class
