Option Explicit On : Option Strict Off
Imports System.Text
Imports System.Threading
Imports VALSALOR.Tools

''' <summary>
''' Provides static wrapper methods to access all user level settings in the running assembly.
''' <para>This class must be initialized with a file path before any other action is taken.</para>
''' </summary>
Public Class UserSettings
    ''' <summary>
    ''' Initializes the UserSettings by setting the <see cref="DataFileDPNE"/> and deserializing the <see cref="Values"/>
    ''' from the file.
    ''' <para>This method must be called before any other action is taken in this class.</para>
    ''' </summary>
    ''' <param name="dataFile">The file to use for data storage.</param>
    Public Shared Sub Initialize(ByVal dataFile As String)
        ' The path is stored before the read so SaveValues writes back to this same file even when
        ' it does not exist yet.
        DataFileDPNE = dataFile
        ' A missing, unreadable or malformed file is ignored here, so startup never fails on it
        ' and the settings simply start empty. A file that exists but could not be read is not
        ' written back, so a save cannot overwrite the settings stored in it.
        Try
            If System.IO.File.Exists(dataFile) = True Then
                Values = JF_Tools.ObjectFromXml(Of SettingsDictionary)(System.IO.File.ReadAllText(dataFile))
            End If
        Catch ex As Exception
            DataFileDPNE = Nothing
        End Try
        ' Values is still Nothing when the file was absent or deserialization failed; the empty
        ' dictionary lets EnsureInitialization pass from now on.
        If Values Is Nothing Then
            Values = New SettingsDictionary
        End If
    End Sub

    ''' <summary>
    ''' Only shared members are used, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A named subclass with a public parameterless constructor, the form the XML helpers need to
    ''' build the dictionary.
    ''' </summary>
    Public Class SettingsDictionary
        Inherits SerializableDictionary(Of String, Object)
        Public Sub New()
        End Sub
    End Class

    Private Shared SaveValuesScheduleTimer As Timers.Timer

    Private Shared ReadOnly ValuesLock As New Object()
    Private Shared Property DataFileDPNE As String
    Private Shared Property Values As SettingsDictionary

    ''' <summary>
    ''' Values being Nothing is the sole marker of an uninitialized class; every public accessor
    ''' calls this first.
    ''' </summary>
    Private Shared Sub EnsureInitialization()
        If Values Is Nothing Then
            Throw New InvalidOperationException("UserSettings must be initialized before any other use.")
        End If
    End Sub

    ''' <summary>
    ''' A stored value of any type comes back through ToString; a stored Nothing gives defaultValue.
    ''' </summary>
    Public Shared Function GetValueString(key As String, Optional defaultValue As String = "") As String
        Dim value As Object = GetValue(key, defaultValue)
        If value IsNot Nothing Then
            Return value.ToString()
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Accepts a boxed Integer or text that Integer.TryParse reads, e.g. "42" gives 42; text like
    ''' "4.2" gives defaultValue.
    ''' </summary>
    Public Shared Function GetValueInt(key As String, Optional defaultValue As Integer = 0) As Integer
        Dim value As Object = GetValue(key, defaultValue)
        If value IsNot Nothing Then
            If TypeOf value Is Integer Then Return CType(value, Integer)
            Dim returnValue As Integer
            If Integer.TryParse(value.ToString(), returnValue) Then
                Return returnValue
            End If
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Accepts a Boolean, "True"/"false" text, or integer text where any nonzero is True, e.g. "0"
    ''' gives False and "-1" gives True.
    ''' </summary>
    Public Shared Function GetValueBool(key As String, Optional defaultValue As Boolean = False) As Boolean
        Dim value As Object = GetValue(key, defaultValue)
        If value IsNot Nothing Then
            If TypeOf value Is Boolean Then Return CType(value, Boolean)
            Dim returnValue As Boolean
            If Boolean.TryParse(value.ToString(), returnValue) Then
                Return returnValue
            End If
            Dim intValue As Integer
            If Integer.TryParse(value.ToString(), intValue) Then
                Return intValue <> 0
            End If
        End If
        Return defaultValue
    End Function

    Public Shared Function GetValueDate(key As String, Optional defaultValue As DateTime = #1/1/1900#) As DateTime
        Dim value As Object = GetValue(key, defaultValue)
        If value IsNot Nothing Then
            If TypeOf value Is DateTime Then Return CType(value, DateTime)
            Dim returnValue As DateTime
            ' DateTime.TryParse uses the current culture, so the same stored text can parse
            ' differently on machines with other settings.
            If DateTime.TryParse(value.ToString(), returnValue) Then
                Return returnValue
            End If
        End If
        Return defaultValue
    End Function

    Public Shared Function GetValue(key As String, defaultValue As Object) As Object
        EnsureInitialization()
        Dim value As Object
        If Values.ContainsKey(key) = True Then
            value = Values(key)
        Else
            value = defaultValue
        End If
        ' Strings are stored with CR and LF replaced by markers, see SetValue; the markers are
        ' turned back here, for defaultValue as well.
        If value IsNot Nothing AndAlso value.GetType() Is GetType(String) Then
            Dim valueAsString = New StringBuilder(value.ToString())
            value = valueAsString.Replace("[#xml-preserved-cr#]", vbCr).Replace("[#xml-preserved-lf#]", vbLf).ToString()
        End If
        Return value
    End Function

    Public Shared Sub SetValue(Of T)(key As String, value As T)
        EnsureInitialization()
        ' Line breaks are encoded only when T is String; a string passed with T as Object is
        ' stored as it is.
        If value IsNot Nothing AndAlso GetType(T) Is GetType(String) Then
            Dim valueAsString = New StringBuilder(value.ToString())
            ' The markers keep line breaks intact through the XML file, where a parser would
            ' normalize CR LF to LF.
            value = CType(CObj(valueAsString.Replace(vbCr, "[#xml-preserved-cr#]").Replace(vbLf, "[#xml-preserved-lf#]").ToString()), T)
        End If
        SyncLock ValuesLock
            If Values.ContainsKey(key) = True Then
                Values(key) = value
            Else
                Values.Add(key, value)
            End If
        End SyncLock
        ' The first change starts a one-second one-shot timer; changes made before it fires do not
        ' extend it and are written by that same save.
        ScheduleSaveValues()
    End Sub

    Private Shared Sub ScheduleSaveValues()
        If SaveValuesScheduleTimer Is Nothing Then
            ' AutoReset False fires Elapsed once per Start, on a thread-pool thread, which is why
            ' SaveValues takes ValuesLock.
            SaveValuesScheduleTimer = New Timers.Timer With {
                .Interval = 1000,
                .AutoReset = False
            }
            AddHandler SaveValuesScheduleTimer.Elapsed, Sub() SaveValues()
        End If
        SaveValuesScheduleTimer.Start()
    End Sub

    ''' <summary>
    ''' Serializes the whole dictionary under ValuesLock so SetValue cannot change it mid-write; it
    ''' can also be called directly to write at once.
    ''' </summary>
    Public Shared Sub SaveValues()
        EnsureInitialization()
        SyncLock ValuesLock
            Dim serializedValues = JF_Tools.ObjectToXml(Values)
            System.IO.File.WriteAllText(DataFileDPNE, serializedValues)
        End SyncLock
    End Sub

End Class
