''' <summary>
''' Record for an SAP object to be checked in. The constructor sets every string to "" and both
''' numbers to 0, so fresh instances hold no Nothing. Setters store values unchecked.
''' </summary>
Public Class SAPObjectForCI_cls
	''' <summary>
	''' Backing fields for the public properties; within this class they are only read and written
	''' through the matching properties.
	''' </summary>
	Private _SAPKey As String
	Private _Filepath As String
	Private _App_Version As String
	Private _App_Version_Ext As String
	Private _ObjectType As String
       Private _APLevel As Integer
       Private _Components As Integer

	''' <summary>
	''' Defaults are assigned through the property setters, not the fields, so any check later added
	''' to a setter also runs on construction.
	''' </summary>
	Public Sub New()
		Me.SAPKey = ""
		Me.Filepath = ""
		Me.App_Version = ""
		Me.App_Version_Ext = ""
		Me.ObjectType = ""
           ' A stored 0 looks the same as the default, so callers cannot tell an unset level or
           ' count from a real zero.
           Me.APLevel = 0
           Me.Components = 0
	End Sub

	''' <summary>
	''' Getters return the field as stored, so a caller that sets Nothing reads Nothing back despite
	''' the constructor's defaults.
	''' </summary>
	Public Property SAPKey() As String
		Get
			Return _SAPKey
		End Get
		Set(ByVal value As String)
			_SAPKey = value
		End Set
	End Property
	Public Property Filepath() As String
		Get
			Return _Filepath
		End Get
		Set(ByVal value As String)
			_Filepath = value
		End Set
	End Property
	Public Property App_Version() As String
		Get
			Return _App_Version
		End Get
		Set(ByVal value As String)
			_App_Version = value
		End Set
	End Property
	Public Property App_Version_Ext() As String
		Get
			Return _App_Version_Ext
		End Get
		Set(ByVal value As String)
			_App_Version_Ext = value
		End Set
	End Property
	Public Property ObjectType() As String
		Get
			Return _ObjectType
		End Get
		Set(ByVal value As String)
			_ObjectType = value
		End Set
	End Property
	Public Property APLevel() As Integer
		Get
			Return _APLevel
		End Get
		Set(ByVal value As Integer)
			_APLevel = value
		End Set
       End Property
       Public Property Components() As Integer
           Get
               Return _Components
           End Get
           Set(ByVal value As Integer)
               _Components = value
           End Set
       End Property
End Class
