Imports System.ComponentModel
Imports VALSALOR.PlmJobManager.JobServer.ObjectGrouping
Imports Xunit

Public Class ObjectGroupsTests

    ''' <summary>
    ''' Job 3: the group list as the group grid binds it — a new row gets the next key, adds, edits
    ''' and removals are reported, Sort orders by key, and a missing or too long key is an error.
    ''' </summary>
    <Fact>
    Public Sub ObjectGroups_NewRowGetsNextKey_ReportsChanges_SortsAndValidates()
        ' X3 does not follow the Gr pattern, and the highest Gr number among these keys is 07.
        Dim groups As New BindableObjectGroups({New ObjectGroup With {.Key = "Gr07", .Name = "Pumps"},
                                                New ObjectGroup With {.Key = "X3"},
                                                New ObjectGroup With {.Key = "Gr01", .Name = "Valves"}})
        Dim events As New List(Of String)
        AddHandler groups.ObjectGroupAdded, Sub(s, e) events.Add("added " & e.ObjectGroup.Key)
        AddHandler groups.ObjectGroupChanged, Sub(s, e) events.Add($"changed {e.ObjectGroup.Key}.{e.ChangedPropertyName}")
        AddHandler groups.ObjectGroupRemoved, Sub(s, e) events.Add("removed " & e.ObjectGroup.Key)

        ' With keys Gr07, X3 and Gr01, the new row gets Gr08, one past the highest Gr number, and
        ' its added event is the first one raised.
        Dim newGroup = groups.AddNew()
        Assert.Equal("Gr08", newGroup.Key)
        newGroup.Name = "Motors"
        ' One assignment to ReferencedObjectCount_IR raises two changed events, the second for
        ' ReferencedObjectCount, which then reads 5.
        groups(0).ReferencedObjectCount_IR = 5
        ' Index 1 is X3, the only key that is not a Gr key.
        groups.RemoveAt(1)
        Assert.Equal({"added Gr08", "changed Gr08.Name", "changed Gr07.ReferencedObjectCount_IR",
                      "changed Gr07.ReferencedObjectCount", "removed X3"}, events)
        Assert.Equal(5, groups(0).ReferencedObjectCount)

        groups.Sort()
        Assert.Equal({"Gr01", "Gr07", "Gr08"}, groups.Select(Function(g) g.Key))
        ' GetById still finds the added group after Sort has moved it.
        Assert.True(groups.Contains(groups.GetById(newGroup.Id)))

        Dim errorInfo As IDataErrorInfo = newGroup
        Assert.Equal("", errorInfo.Error)
        ' A key made only of spaces counts as missing; the indexer accepts the column name in any
        ' case, as "Key" and "key" show.
        newGroup.Key = "   "
        Assert.Equal("A group key is required.", errorInfo("Key"))
        newGroup.Key = New String("k"c, 129)
        Assert.Equal("The group key is limited to 128 characters.", errorInfo("key"))
        ' With two columns failing, Error lists each one as "column: message" followed by a
        ' newline, key before name; the limits are 128 characters for the key and 255 for the
        ' name.
        newGroup.Name = New String("n"c, 256)
        Assert.Equal("Key: The group key is limited to 128 characters." & Environment.NewLine &
                     "Name: The name is limited to 255 characters." & Environment.NewLine, errorInfo.Error)
    End Sub

End Class
