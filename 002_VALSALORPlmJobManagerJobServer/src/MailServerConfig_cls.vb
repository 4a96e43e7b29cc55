Imports System.Net
Imports System.Security.Permissions
Imports System.Xml.Serialization
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.ComponentModel

''' <summary>
''' defines a mail server configuration
''' </summary>
''' <remarks></remarks>
<Serializable(), TypeConverter(GetType(VALSALOR.Tools.OrderedPropertyGrid.PropertySorter))>
Public Class MailServerConfig_cls
  ''' <summary>
  ''' This is a public key for this settings class. Renaming it changes the key any caller uses
  ''' for it.
  ''' </summary>
  Public Const ClassKey As String = "JobMgrMailServerConfigs"

#Region "Category 01: Mail Server Configuration"

  Private Const Category01_MailServerConfig As String = "Mail Server Configuration"

  ''' <summary>
  ''' define the Mail Server Configuration name 
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <DisplayName("01: Mail Server Config Name"),
  Description("defines the name of the ,mail server configuration"),
  Category(Category01_MailServerConfig),
      PropertyOrder(10)>
  Public Property Name As String = ""


  ''' <summary>
  ''' defines the email adress of the mail sender 
  ''' </summary>
  ''' <returns>adress as string</returns>
  ''' <remarks></remarks>
  <DisplayName("02: Mail Sender Adress"),
  Description("defines email adress of the mail sender"),
  Category(Category01_MailServerConfig),
      PropertyOrder(20)>
  Public Property SenderEMailAdress As String = ""

  ''' <summary>
  ''' defines the mailserver type
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <DisplayName("03: Mail Server Type"),
  Description("defines the type of the mail server"),
  Category(Category01_MailServerConfig),
      PropertyOrder(30)>
  Public Property MailServerType As MailServerType_Enum
    Get
      Return MailServerType_enum_lp
    End Get
    Set(value As MailServerType_Enum)
      MailServerType_enum_lp = value
    End Set
  End Property
  ''' <summary>
  ''' New configurations default to SMTP, which is the only type that has a settings block here.
  ''' </summary>
  Private MailServerType_enum_lp As MailServerType_Enum = MailServerType_Enum.SMTP

  ''' <summary>
  ''' enum to define the mail server type
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum MailServerType_Enum
    ''' <summary>
    ''' Only SMTP has matching settings in this class.
    ''' </summary>
    SMTP
    IMAP_not_jet_implemented
    MAPI_not_jet_implemented
    notSet_or_unknown
  End Enum

#Region "Smtp_cls"

  ''' <summary>
  ''' defines the smtp mail server configuration
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable(), TypeConverter(GetType(VALSALOR.Tools.OrderedPropertyGrid.PropertySorter))>
  Public Class Smtp_cls

    Private Const Category01_SmtpConfig As String = "SMTP Configuration"


    ''' <summary>
    ''' returns the Smtp server name, for example MyCompanySmtpServer
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DisplayName("04.1: SMTP Server Name"),
     Description("SmtpServer Name (Host) MySmtpMailServerName Example: MyDomainSmtpServer"),
     Category(Category01_SmtpConfig),
     PropertyOrder(410)>
    Public Property Server As String

    ''' <summary>
    ''' returns the user name for the smtp mail account
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DisplayName("04.2: User Name"),
   Description("Smtp User Name Example: MyDomain\MyUserName"),
   Category(Category01_SmtpConfig),
   PropertyOrder(420)>
    Public Property User As String = ""


    ''' <summary>
    ''' This holds exactly what was last assigned to Password, which may be clear text or text
    ''' read back already encrypted.
    ''' </summary>
    Private Property Password_lp As String = ""
    ''' <summary>
    ''' password of the smtp user(encrypted when saved)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DisplayName("04.3: Password"),
     Description("Smtp Password Example: mypasswordxyz"),
     Category(Category01_SmtpConfig),
     PropertyOrder(430),
     PasswordPropertyText(True)>
    Public Property Password As String
      Get
        ' The getter encrypts on every read, so the grid and the serializer always see the
        ' encrypted form and never the stored value.
        Return JF_Encryption.EncryptAuto(Password_lp, Nothing)
      End Get
      Set(value As String)
        ' This stores the value unchanged. A value loaded from XML therefore stays in its
        ' encrypted form until it is read through Password_Plaintext.
        Password_lp = value
      End Set
    End Property

    ''' <summary>
    ''' password of the smtp user
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore(), Browsable(False)>
    Public ReadOnly Property Password_Plaintext As String
      Get
        ' This goes through the Password getter, so it works whether the stored value came from
        ' the grid or from XML. XmlIgnore keeps clear text out of serialized files, and
        ' Browsable(False) keeps it out of the grid.
        Return JF_Encryption.DecryptIfEncrypted(Password, Nothing)
      End Get
    End Property


    ''' <summary>
    ''' defines the smtp port
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DisplayName("04.4: Port"),
     Description("Smtp port, #Example: 25 (SMTP Default),521"),
     Category(Category01_SmtpConfig),
     PropertyOrder(440)>
    Public Property Port As Integer

    ''' <summary>
    ''' defines if SSL is available or not
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DisplayName("04.5: Enable SSL"),
     Description("defines if ssl should be used or not (dafult is false)"),
     Category(Category01_SmtpConfig),
     PropertyOrder(450)>
    Public Property EnableSSL As Boolean = False


    ''' <summary>
    ''' defines the security protocol for SSL/TLS communication
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("04.6: Security Protocol"),
     Description("defines the ssl / tls security protocol that should be used"),
     Category(Category01_SmtpConfig),
     PropertyOrder(460)>
    Public Property SecurityProtocol As SecurityProtocolType = SecurityProtocolType.SystemDefault

    ''' <summary>
    ''' create a string representation of the smtp mailserver
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
      ' A Port of 0 is printed as nothing after the colon. For example, "Server [mail:], User
      ' [u], SSL [False]" with port 0, or "Server [mail:25], ..." with port 25.
      Return $"Server [{Server}:{If(Port <> 0, Port.ToString, "")}], User [{[User]}], SSL [{EnableSSL.ToString}]"
    End Function
  End Class

#End Region 'Smpt_cls

  ''' <summary>
  ''' defines the smtp mail server configuration details
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <DisplayName("04: SMTP Settings"),
   Description("defines the smtp configuration for the mail server"),
   Category(Category01_MailServerConfig),
   TypeConverter(GetType(ExpandableObjectConverter)),
   EditorBrowsable(EditorBrowsableState.Always),
   PropertyOrder(40)>
  Public Property Smtp As New Smtp_cls


#End Region 'Category 01: MailServer Configuration




  ''' <summary>
  ''' returns Name of the MailServer Configuration
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function ToString() As String
    ' This is shown as the item label in the collection editor. An empty Name gives an empty
    ' label.
    Return Name
  End Function


End Class
