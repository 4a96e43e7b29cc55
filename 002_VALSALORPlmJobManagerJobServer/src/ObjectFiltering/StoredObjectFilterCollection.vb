' Keeps saved object filter conditions as XML files and loads them back as a combined list.
' ObjectFilterStore wraps one condition set with save details and runtime-only fields.
' StoredObjectFilterCollection reads two folders, customer defaults then a recent-filters ring
' buffer, with a Nothing entry between them. Each group gets its own display text.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Xml.Serialization
Imports VALSALOR.Tools

Namespace ObjectFiltering


''' <summary>
''' object to simplify storing ObectFilterCondition instances.
''' </summary>
Public Class ObjectFilterStore
    ''' <summary>
    ''' Filled by the ObjectFilterConditions setter, so it tracks the conditions rather than being
    ''' set by hand.
    ''' </summary>
    Public Property Overview As String
    ''' <summary>
    ''' Set to the current time when an instance is created; a value read back from XML replaces it.
    ''' </summary>
    Public Property SaveDate As Date = Now
    Public Property SavedByUser As String
    Public Property SavedOnComputername As String

    ''' <summary>
    ''' These runtime-only members are kept out of the XML; the loader sets them after reading a
    ''' file.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property DisplayName As String
        Get
            Return ToString()
        End Get
    End Property

    <XmlIgnore>
    Public Property IndexNumber As Integer

    <XmlIgnore>
    Public Property RestoredFromDPNE As String

    <XmlIgnore>
    Public ReadOnly Property RestoredFromNE As String
        Get
            Return Path.GetFileName(RestoredFromDPNE)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property RestoredFromN As String
        Get
            Return Path.GetFileNameWithoutExtension(RestoredFromDPNE)
        End Get
    End Property

    <XmlIgnore>
    Public Property ToStringFormatFunc As Func(Of ObjectFilterStore, String)

    Private objectFilterConditions_lp As ObjectFilterConditions
    Public Property ObjectFilterConditions As ObjectFilterConditions
        Set(value As ObjectFilterConditions)
            objectFilterConditions_lp = value
            If value IsNot Nothing Then
                ' CRLF is replaced before LF so each Windows line break becomes one ';' instead of
                ' leaving a stray CR, e.g. "a" CRLF "b" LF "c" gives "a;b;c".
                Overview = value.ToString().Replace(vbCrLf, ";").Replace(vbLf, ";")
            Else
                Overview = String.Empty
            End If

        End Set
        Get
            Return objectFilterConditions_lp
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The loader installs a formatter per folder; without one, the file name and the
        ' conditions text are joined.
        If ToStringFormatFunc IsNot Nothing Then
            Return ToStringFormatFunc.Invoke(Me)
        Else
            Return String.Format("{0} - {1}", Me.RestoredFromN, Me.ObjectFilterConditions.ToString())
        End If
    End Function

End Class

Public Class StoredObjectFilterCollection
    Private ReadOnly customerDefaultDP As String
    Private ReadOnly customerDefaultFilemask As String
    Private ReadOnly ringbufferDP As String
    Private ReadOnly ringbufferFilemask As String

    Private objectFilterStoreList As List(Of ObjectFilterStore)

    ''' <summary>
    ''' With this constructor the list already exists, so GetFilterCollection returns it and never
    ''' reads the folders.
    ''' </summary>
    Public Sub New(objectFilterStoreCollection As IEnumerable(Of ObjectFilterStore))
        objectFilterStoreList = New List(Of ObjectFilterStore)(objectFilterStoreCollection)
    End Sub

    Public Sub New(customerDefaultDP As String,
                   customerDefaultFilemask As String,
                   ringbufferDP As String,
                   ringbufferFilemask As String)
        Me.customerDefaultDP = customerDefaultDP
        Me.customerDefaultFilemask = customerDefaultFilemask
        Me.ringbufferDP = ringbufferDP
        Me.ringbufferFilemask = ringbufferFilemask
    End Sub

    Public ReadOnly Property FilterCollection As List(Of ObjectFilterStore)
        Get
            Return GetFilterCollection()
        End Get
    End Property

    Private Function GetFilterCollection() As List(Of ObjectFilterStore)
        ' The list is built once, on the first access that loads both folders, so preset files
        ' added or changed later are not picked up.
        If objectFilterStoreList Is Nothing Then
            Dim storeList As New List(Of ObjectFilterStore)
            storeList.AddRange(LoadFilterStores(customerDefaultDP, customerDefaultFilemask,
                                                            toStringFormatFunc:=Function(filterStore_p) filterStore_p.RestoredFromN))
            ' The Nothing entry stands for "no filter" and sits between the two groups, so code
            ' reading FilterCollection must accept a null item.
            storeList.Add(Nothing) ' we need an None-Filter
            storeList.AddRange(LoadFilterStores(ringbufferDP, ringbufferFilemask,
                                                            toStringFormatFunc:=Function(filterStore_p) String.Format("Recent {0:00}: {1}",
                                                                                                                      filterStore_p.IndexNumber,
                                                                                                                      filterStore_p.Overview)))
            objectFilterStoreList = storeList
        End If
        Return objectFilterStoreList
    End Function

    ''' <summary>
    ''' As an iterator, this reads the folder only when AddRange enumerates it.
    ''' </summary>
    Private Iterator Function LoadFilterStores(path_DP_p As String,
                                               filemask_p As String,
                                               Optional toStringFormatFunc As Func(Of ObjectFilterStore, String) = Nothing) As IEnumerable(Of ObjectFilterStore)
        ' The files are sorted by full path, so IndexNumber follows file-name order within the
        ' folder.
        Dim lp_FilterStores As IOrderedEnumerable(Of String) _
            = From filterStore_DPNE As String In Directory.GetFiles(path_DP_p, filemask_p)
              Order By filterStore_DPNE

        Dim lp_index As Integer = 0
        For Each filterStore_DPNE As String In lp_FilterStores
            Try
                Dim lp_FilterStore_XmlString As String = File.ReadAllText(filterStore_DPNE)
                ' An empty file is skipped without using up an index.
                If String.IsNullOrEmpty(lp_FilterStore_XmlString) Then Continue For
                Dim lp_FilterStore As ObjectFilterStore = JF_Tools.ObjectFromXml(Of ObjectFilterStore)(lp_FilterStore_XmlString)
                If lp_FilterStore Is Nothing Then Continue For

                lp_FilterStore.RestoredFromDPNE = filterStore_DPNE
                lp_FilterStore.ToStringFormatFunc = toStringFormatFunc
                ' The index advances only for files that produce a store, so a group's indexes run
                ' 0, 1, 2 with no gaps.
                lp_FilterStore.IndexNumber = lp_index : lp_index += 1
                Yield lp_FilterStore
            Catch ex As Exception
            End Try
        Next

    End Function
End Class

End Namespace
