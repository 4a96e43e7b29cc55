' Describes one rule that switches job control on or off for targets matched by name. It renders
' the rule as a one-line summary or as a multi-line info block. Name keeps its raw text in Name_lp
' and is read back through StringEnvironValuesGet. LikeName tests a candidate against each
' ;-separated pattern of that processed Name.
Option Compare Text

Imports System.ComponentModel
Imports System.Text
Imports VALSALOR.Tools
Imports VALSALOR.Tools.JF_Tools

''' <summary>
''' This can be used to set some defaults for the priority list
''' </summary>
<Serializable()>
Public Class JobControlActivStatus_cls

    ''' <summary>
    ''' The numeric prefixes in the display names keep the property grid's alphabetical sort in this
    ''' order.
    ''' </summary>
    <DisplayName("01 - Rule is activ")>
    <Description("defines the rule is activ or not (default: true)")>
    Public Property IsActiv As Boolean = True

    <DisplayName("02 - Rule Name")>
    <Description("defines the name of this rule")>
    Public Property RuleName As String = ""

    <DisplayName("03 - Type")>
    <Description("defines the type of the job control active status")>
    Public Property Type As JobControlActivStatusTypeEnum = JobControlActivStatusTypeEnum.UNK

    <DisplayName("04 - Type Name")>
    <Description("defines the name of the job control type, you can define multiple names seperated with ; and you can use wildcards (*)" & _
                 vbNewLine & "you can also use environment variables" & _
                 vbNewLine & "Example: plmhost-01;%ComputerName%;jf-*" & _
                 vbNewLine & "Hint...: if Type Name is set to #Current# then the name will automatically be set to the current job packet settings")>
    Public Property Name As String
        Get
            ' Every read passes the stored text through StringEnvironValuesGet, while the setter
            ' keeps the text as entered, so LikeName, ToString and InfoStringGet all work on the
            ' processed form.
            Return StringEnvironValuesGet(Name_lp)
        End Get
        Set(ByVal value As String)
            Name_lp = value
        End Set
    End Property
    Private Property Name_lp As String = ""

    <DisplayName("05 - Status")>
    <Description("defines the status Of the job control that should be set")>
    Public Property Status As JobControlActivStatusEnum = JobControlActivStatusEnum.UNK

    <DisplayName("06 - Description")>
    <Description("defines a description / note, that will be displayed In the JobServer at JobControlInfo")>
    Public Property Description As String = ""

    ''' <summary>
    ''' Hidden from the property grid. Only the constructors that take arguments set it, to
    ''' Date.Now, so an instance made by the empty constructor keeps the default Date.
    ''' </summary>
    <Browsable(False)>
    Public Property TimeStamp As Date = Nothing

    ''' <summary>
    ''' define the JobPacketName, that is used to filter jobs
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property JobPacketName As String = ""

    ''' <summary>
    ''' checks the jobcontrol.name to like the modulename
    ''' </summary>
    ''' <param name="text_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LikeName(ByVal text_p As String) As Boolean

        ' Entries are split on ";" with empty ones dropped, so an empty Name matches nothing.
        ' Example: Name "plmhost-01;jf-*" matches "VALSALOR-Node3" through Like. As JobGroup, "Grp"
        ' also matches "MainGrp" through EndsWith. text_p must not be Nothing.
        For Each namePattern As String In Name.Split({";"}, StringSplitOptions.RemoveEmptyEntries)
            If text_p.ToLower Like namePattern.ToLower Then Return True

            ' in case of type JobGroup also check the endsWidth
            If Type = JobControlActivStatusTypeEnum.JobGroup And text_p.ToLower.EndsWith(namePattern.ToLower) Then Return True
        Next

        ' Reached when Name yields no entries or when no entry matches.
        Return False

    End Function

    ''' <summary>
    ''' formats a text that can be used as InfoString
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String

        Dim result As String

        ' A rule name wins over the field dump: RuleName "Nightly" gives "Rule: Nightly", while an
        ' empty one gives for example "Type:[JobGroup] Name:[jf-*] Status:[Activ] Description:[]".
        If Not String.IsNullOrEmpty(RuleName) Then
            result = "Rule: " & RuleName
        Else
            result = String.Format("Type:[{0}] Name:[{1}] Status:[{2}] Description:[{3}]", Type.ToString, Name, Status.ToString, Description)
        End If

        Return result

    End Function

    Public Function InfoStringGet(HostName_p As String, TimeStamp_p As DateTime) As String

        Dim MySb As New StringBuilder
        Dim OnOff As String = ""

        ' Only Activ and Inactiv get a word; any other status, such as UNK, leaves OnOff empty, so
        ' the first row's label becomes just " at".
        Select Case Status
            Case JobControlActivStatusEnum.Activ
                OnOff = "Activated"
            Case JobControlActivStatusEnum.Inactiv
                OnOff = "Deactivated"
        End Select

        ' The first row uses the TimeStamp_p argument, not the TimeStamp property, formatted as
        ' day.month.year with a 24-hour clock. Every label goes through StringPadRight with the
        ' same width 18 and fill arguments, so all five rows are built alike.
        MySb.AppendLine(String.Format("{0} {1}", StringPadRight(String.Format("{0} at", OnOff), 18, "."c, ":", "~"c), TimeStamp_p.ToString("dd.MM.yyyy HH:mm:ss")))
        MySb.AppendLine(String.Format("{0} {1}", StringPadRight("Job Client", 18, "."c, ":", "~"c), HostName_p))
        MySb.AppendLine(String.Format("{0} {1}", StringPadRight("Job Packet", 18, "."c, ":", "~"c), JobPacketName))
        MySb.AppendLine(String.Format("{0} Type:[{1}] Name:[{2}] Status:[{3}]", StringPadRight("JobCtrlActiv Rule", 18, "."c, ":", "~"c), Type.ToString, Name, Status.ToString))
        MySb.AppendLine(String.Format("{0} {1}", StringPadRight("Description", 18, "."c, ":", "~"c), Description))

        Return MySb.ToString

    End Function

    ''' <summary>
    ''' Leaves every property at its declared default: active, UNK type and status, and empty
    ''' strings.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal Type_p As JobControlActivStatusTypeEnum, ByVal Name_p As String, ByVal Status_p As JobControlActivStatusEnum, ByVal Description_p As String)
        Type = Type_p
        ' Assigning through Name stores Name_p unprocessed in Name_lp; StringEnvironValuesGet is
        ' applied only when Name is read.
        Name = Name_p
        Status = Status_p
        Description = Description_p
        TimeStamp = Date.Now
    End Sub

    ''' <summary>
    ''' Same as the four-argument constructor, plus the job packet name that InfoStringGet prints on
    ''' its Job Packet row.
    ''' </summary>
    Public Sub New(ByVal Type_p As JobControlActivStatusTypeEnum, ByVal Name_p As String, ByVal Status_p As JobControlActivStatusEnum, ByVal Description_p As String, ByVal JobPacketName_p As String)
        Type = Type_p
        Name = Name_p
        Status = Status_p
        Description = Description_p
        TimeStamp = Date.Now
        JobPacketName = JobPacketName_p
    End Sub

End Class
