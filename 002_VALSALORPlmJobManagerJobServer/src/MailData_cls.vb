' Holds one outgoing mail as a data object: sender, recipient list, subject and body, attachment
' list and an HTML flag. The version stamp is stored only when explicitly set; otherwise reading
' it reports the running assembly version.
Option Compare Text

Imports System.Xml.Serialization

Public Class MailData_cls

  Public Property MyVersionStamp As String
    Get
      ' An empty stamp counts as unset, so assigning "" makes the getter fall back to the assembly
      ' version again.
      If MyVersionStamp_lp <> "" Then
        Return MyVersionStamp_lp
      Else
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
      End If
    End Get
    Set(value As String)
      MyVersionStamp_lp = value
    End Set
  End Property
  Private MyVersionStamp_lp As String = ""


  Public Property Sender As New Sender_cls

  Public Property Recipients As New Recipients

  Public Property Content As New Contents_cls

  Public Property Attchments As New Attchments_cls

  Public Property MailBodyIsHTML As Boolean = False

End Class
Public Class Contents_cls
  Public Property BodyText As String = ""
  Public Property Subject As String = ""
End Class
Public Class Recipients
  Inherits List(Of Recipients.Recipient_cls)
  Public Class Recipient_cls

    Public Sub New(ByVal MailAddress As String, ByVal RealName As String, ByVal RecipientType As RecipientType)
      Me.MailAddress = MailAddress
      Me.RealName = RealName
      Me.RecipentType = RecipientType
    End Sub

    ''' <summary>
    ''' A parameterless constructor lets XML serialization create recipients; the defaults are empty
    ''' address and name with type ToRec.
    ''' </summary>
    Public Sub New()
      MailAddress = ""
      RealName = ""
      RecipentType = RecipientType.ToRec
    End Sub

    Public Property RecipentType As RecipientType
    Public Property RealName As String
    Public Property MailAddress As String
  End Class
End Class
Public Class Sender_cls
  Public Property MailAddress As String
  Public Property RealName As String
End Class
