Option Compare Text

Imports System.IO
Imports VALSALOR.Tools.JF_Tools
Imports VALSALOR.Tools

''' <summary>
''' this class is used to export the current status of the jobprocess to the XML-File
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class JobProcessInfo

    Public JobClientProcessID As Integer
    Public JobClientProcessName As String
    Public ProcessID As Integer
    Public ProcessName As String
    Public ProcessStartTime As DateTime
    ''' <summary>
    ''' this list is filled when the job is running, and should be getting all the 
    ''' rules that are defined 
    ''' </summary>
    Public JobControlActiveStatusList As New List(Of JobControlActivStatus_cls)
    Public JobPacketName As String

    'this is the XML file that is storing the current JobControlActive Status List
    Public Const JobProcessInfo_NE As String = "zzJobProcessInfo.xml"

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' constructor...and also fills data with given process
    ''' </summary>
    ''' <param name="Process"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Process As Process, ByVal JobPacketName_p As String)

        ' GetCurrentProcess is shared, so this is the process running this code (the job client),
        ' not the Process argument.
        JobClientProcessID = Process.GetCurrentProcess.Id
        JobClientProcessName = Process.GetCurrentProcess.ProcessName
        ProcessID = Process.Id
        ProcessName = Process.ProcessName
        ' StartTime throws if the process has already exited or cannot be accessed, and the
        ' constructor lets that through.
        ProcessStartTime = Process.StartTime
        Me.JobPacketName = JobPacketName_p

    End Sub

    ''' <summary>
    ''' get job progress object from file
    ''' </summary>
    ''' <param name="JobFolder"></param>
    Public Shared Function LoadFromFile(JobFolder As DirectoryInfo) As JobProcessInfo

        ' The file name is always JobProcessInfo_NE directly inside the job folder.
        Return LoadFromFile(XmlDPNE_Get(JobFolder))

    End Function

    ''' <summary>
    ''' loads jobprogressInfo From the JobProgressFile
    ''' </summary>
    ''' <param name="JobProcessFile_DPNE"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoadFromFile(ByVal JobProcessFile_DPNE As String) As JobProcessInfo

        Dim JobProgressXmlString As String = ""
        Dim JobProgressObj As JobProcessInfo

        Try
            'read the xml file
            Using sr As New StreamReader(New FileStream(JobProcessFile_DPNE, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                JobProgressXmlString = sr.ReadToEnd
            End Using

            'convert xml to object
            JobProgressObj = JobProcessInfo.LoadFromXmlString(JobProgressXmlString)

        Catch ex As Exception
            ' Any failure, from a missing file to half-written XML, gives Nothing, so callers must
            ' test the result.
            JobProgressObj = Nothing
        End Try

        'return the object
        Return JobProgressObj

    End Function

    ''' <summary>
    ''' loads jobprogressInfo from a xml string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoadFromXmlString(ByVal xmlString_p As String) As JobProcessInfo

        Dim JobProgressControlObj As JobProcessInfo

        Try
            ' convert xml to object
            JobProgressControlObj = ObjectFromXml(Of JobProcessInfo)(xmlString_p)
        Catch ex As Exception
            ' Invalid or empty XML gives Nothing instead of an exception.
            JobProgressControlObj = Nothing
        End Try

        'return the object
        Return JobProgressControlObj

    End Function

    ''' <summary>
    ''' write the jobprogressInfo TO the JobProgressFile
    ''' </summary>
    ''' <param name="JobFolder">jobfolder</param>
    ''' <remarks></remarks>
    Public Sub WriteToFile(ByVal JobFolder As DirectoryInfo)

        ' define the infofilename
        Dim JobProgressFile_DPNE = XmlDPNE_Get(JobFolder)

        WriteToFile(JobProgressFile_DPNE)

    End Sub

    ''' <summary>
    ''' write the jobprogressInfo TO the JobProgressFile
    ''' </summary>
    ''' <param name="JobProcessInfoFile_DPNE">jobprogress info file DPNE</param>
    ''' <remarks></remarks>
    Public Sub WriteToFile(ByVal JobProcessInfoFile_DPNE As String)

        ' storage
        Try
            ' WriteAllText replaces the whole file. A concurrent reader may see partial content
            ' and get Nothing from LoadFromFile. Write errors are dropped, so the old file can
            ' remain.
            IO.File.WriteAllText(JobProcessInfoFile_DPNE, ObjectToXml(Of JobProcessInfo)(Me))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' collects the JobControlActiveStatus lists of all JobProcessInfo files in the JobClientRoot and its job folders
    ''' </summary>
    ''' <param name="JobClientRoot_DP_p"></param>
    ''' <returns></returns>
    Public Shared Function JobControlActiveStatusListFromJobProcessInfoFilesGet(JobClientRoot_DP_p As String) As List(Of JobControlActivStatus_cls)

        ' Stays empty when the root folder does not exist.
        Dim result = New List(Of JobControlActivStatus_cls)

        ' validate JobClientRoot
        If Not IO.Directory.Exists(JobClientRoot_DP_p) Then Return result

        ' search for JobProcessInfoFiles
        Dim JobProcessInfoFileList = New List(Of String)
        ' Only the root and its direct subfolders are searched, one level deep.
        Dim JobProcessInfoFile_DPNE = JF_ToolsFile.FileFindFirstFileInSubDir(JobClientRoot_DP_p, JobProcessInfo_NE, FileIO.SearchOption.SearchTopLevelOnly)
        ' root
        If JobProcessInfoFile_DPNE <> "" Then JobProcessInfoFileList.Add(JobProcessInfoFile_DPNE)
        ' jobfolders
        For Each SubDir In IO.Directory.EnumerateDirectories(JobClientRoot_DP_p, "*", SearchOption.TopDirectoryOnly)
            JobProcessInfoFile_DPNE = JF_ToolsFile.FileFindFirstFileInSubDir(SubDir, JobProcessInfo_NE, FileIO.SearchOption.SearchTopLevelOnly)
            If JobProcessInfoFile_DPNE <> "" Then JobProcessInfoFileList.Add(JobProcessInfoFile_DPNE)
        Next

        ' loop each JobProcessInfo file
        For Each JobProcessInfoFile_DPNE In JobProcessInfoFileList

            Dim jobProcessInfo = LoadFromFile(JobProcessInfoFile_DPNE)
            ' Unreadable files are skipped. Lists are appended as they are, so equal rules from
            ' several files appear more than once.
            If jobProcessInfo IsNot Nothing Then result.AddRange(jobProcessInfo.JobControlActiveStatusList)
        Next

        ' return
        Return result

    End Function

    ''' <summary>
    ''' returns xml DPNE
    ''' </summary>
    ''' <param name="JobFolder">jobfolder</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function XmlDPNE_Get(ByVal JobFolder As System.IO.DirectoryInfo) As String

        ' define the file
        ' JobFolder must not be Nothing.
        Return Path.Combine(JobFolder.FullName, JobProcessInfo_NE)

    End Function

    Public Overrides Function ToString() As String
        Return String.Format("JobProcessInfo: JobClientPID={0}, JobClientPN={1}, JobPID={2}, JobPN={3}", Me.JobClientProcessID, Me.JobClientProcessName, Me.ProcessID, Me.ProcessName)
    End Function


End Class
