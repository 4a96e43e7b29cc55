' Keeps groups of result sections (ResultSecs_cls) by group key, plus a separate Default group.
' AddCopy clones each section into GlobalResSectionDict once per section key and then rebuilds the
' group's list from that dictionary. As a result, groups naming the same section key share one
' clone. ResultSectionsDictInit recreates the group dictionary when it is Nothing, and Contains
' and AddCopy call it before they use the dictionary.
Imports JobManagerResultSections

Public Class ProcessResultSections_cls

    Public Sub New()
        ResetToDefaultValues()
    End Sub

    Public Sub ResetToDefaultValues()
        ' Empties the group dictionary. Default and the shared sections are kept.
        Me.ResultSectionsDict = New Dictionary(Of String, ResultSecs_cls)
    End Sub
    ''' <summary>
    ''' Groups keyed by ResultSecs_cls.Key.
    ''' </summary>
    Private Property ResultSectionsDict As Dictionary(Of String, ResultSecs_cls)

    ''' <summary>
    ''' Default starts as its own group with key "Default" and "-1" and is not placed in the
    ''' dictionary.
    ''' </summary>
    Private Default_lp As New ResultSecs_cls("Default", "-1")
    Public Property [Default] As ResultSecs_cls
        Get
            Return Default_lp
        End Get
        Set(ByVal value As ResultSecs_cls)
            Default_lp = value
        End Set
    End Property

    ''' <summary>
    ''' Looks up by the argument's key and returns the stored instance, not the argument; returns
    ''' Nothing when the key is absent.
    ''' </summary>
    Public Function ResultGroupGet(ByVal ResultSecs_Obj_p As ResultSecs_cls) As ResultSecs_cls

        If Me.ResultSectionsDict.ContainsKey(ResultSecs_Obj_p.Key) Then
            Return Me.ResultSectionsDict(ResultSecs_Obj_p.Key)
        Else
            Return Nothing
        End If

    End Function
    Public Function ResultSecGet(ByVal ResultSecs_p As ResultSecs_cls, ByVal ResultSec_p As ResultSec_cls) As ResultSec_cls

        If Me.ResultSectionsDict.ContainsKey(ResultSecs_p.Key) Then
            Return Me.ResultSectionsDict(ResultSecs_p.Key).ResSecGet(ResultSec_p)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Section clones by section key, where the first clone for a key wins; ResetToDefaultValues
    ''' and ResultSecsClear leave it untouched.
    ''' </summary>
    Private Property GlobalResSectionDict As New Dictionary(Of String, ResultSec_cls)

    Public Sub ResultSectionsDictInit()
        If Me.ResultSectionsDict Is Nothing Then
            Me.ResultSectionsDict = New Dictionary(Of String, ResultSecs_cls)
        End If
    End Sub

    Public Sub AddCopy(ByVal ResultSecs_Obj_p As ResultSecs_cls, ByVal setToDefaultGroup_p As Boolean, ByVal CopyResults_p As Boolean)
        ResultSectionsDictInit()
        ' The object is built before the duplicate check, so sections from a group whose key
        ' already exists still reach the global dictionary.
        Dim rc_lp As ResultSecs_cls = ResultSectionsObjGenerate(ResultSecs_Obj_p, CopyResults_p)
        If Not Me.Contains(rc_lp.Key) Then
            Me.ResultSectionsDict.Add(rc_lp.Key, rc_lp)
        Else
            ' The existing group is kept and the copy just built is discarded.
            rc_lp = Me.ResSecsGet(ResultSecs_Obj_p.Key)
        End If
        If setToDefaultGroup_p Then
            ' Default becomes the same instance stored in the dictionary, so a change made through
            ' either one shows in both.
            Me.Default = rc_lp
        End If

    End Sub
    Private Function ResultSectionsObjGenerate(ByVal ResultSecs_Obj_p As ResultSecs_cls, ByVal CopyResults_p As Boolean) As ResultSecs_cls
        'add in dict
        ResSectionToGlobalDictAdd(ResultSecs_Obj_p.ResultSec_Objs, CopyResults_p)
        'generate new object
        Dim resultsecs_lp As New ResultSecs_cls
        resultsecs_lp.Key = ResultSecs_Obj_p.Key

        For Each ResSectionObj_lp As ResultSec_cls In ResultSecs_Obj_p.ResultSec_Objs
            ' The call at the top of this method has already added every key, so each section is
            ' found here. A key already stored reuses the earlier clone even if its content
            ' differs, and CopyResults_p has no effect for it.
            If GlobalResSectionDict.ContainsKey(ResSectionObj_lp.Key) Then
                resultsecs_lp.ResultSec_Objs.Add(GlobalResSectionDict(ResSectionObj_lp.Key))
            End If
        Next

        Return resultsecs_lp

    End Function

    Private Sub ResSectionToGlobalDictAdd(ByVal ResultSecList_p As List(Of ResultSec_cls), ByVal CopyResults_p As Boolean)
        'add in dict
        For Each resSec_lp As ResultSec_cls In ResultSecList_p
            If Not GlobalResSectionDict.ContainsKey(resSec_lp.Key) Then
                GlobalResSectionDict.Add(resSec_lp.Key, resSec_lp.Clone(CopyResults_p))
            End If
        Next
    End Sub


    ''' <summary>
    ''' check if given Object is allready defined
    ''' </summary>
    Public Function Contains(ByVal ResultSecs_Obj_p As ResultSecs_cls) As Boolean
        ' Initialising first lets Contains run before any AddCopy.
        ResultSectionsDictInit()
        Return Me.Contains(ResultSecs_Obj_p.Key)
    End Function
    Public Function Contains(ByVal ResultSecsKey_p As String) As Boolean
        ResultSectionsDictInit()
        Return Me.ResultSectionsDict.ContainsKey(ResultSecsKey_p)
    End Function
    Public Function ResSecsGet(ByVal ResultSecsKey_p As String) As ResultSecs_cls
        If Me.Contains(ResultSecsKey_p) Then
            Return Me.ResultSectionsDict(ResultSecsKey_p)
        Else
            Return Nothing
        End If
    End Function
    Public Sub ResultSecsObjRemove(ByVal ResultSecs_Obj_p As ResultSecs_cls)
        Me.ResultSecsObjRemove(ResultSecs_Obj_p.Key)
    End Sub
    ''' <summary>
    ''' Removing a missing key does nothing.
    ''' </summary>
    Public Sub ResultSecsObjRemove(ByVal ResultSecsKey_p As String)
        If Me.Contains(ResultSecsKey_p) Then
            Me.ResultSectionsDict.Remove(ResultSecsKey_p)
        End If
    End Sub
    ''' <summary>
    ''' Returns a new list, so changing the list does not change the dictionary.
    ''' </summary>
    Public Function ResultSecsObjectsGet() As List(Of ResultSecs_cls)
        Return Me.ResultSectionsDict.Values.ToList
    End Function
    Public Function ResultSecsKeysGet() As List(Of String)
        Return Me.ResultSectionsDict.Keys.ToList
    End Function
    ''' <summary>
    ''' Empties only the groups; Default and the global sections remain.
    ''' </summary>
    Public Sub ResultSecsClear()
        Me.ResultSectionsDict.Clear()
    End Sub


End Class
