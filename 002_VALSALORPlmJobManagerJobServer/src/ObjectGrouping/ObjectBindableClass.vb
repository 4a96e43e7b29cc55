Option Compare Text

Imports System.ComponentModel
Imports NLog
Imports VALSALOR.Tools

Namespace ObjectGrouping

    ''' --------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Represents a BindableObjectGroup.
    ''' <remarks></remarks>
    ''' </summary>
    ''' --------------------------------------------------------------------------------------------
    Public Class BindableObjectGroup
        Inherits ObjectGroup
        Implements INotifyPropertyChanged, IDataErrorInfo

        ''' <summary>
        ''' Wraps a plain group for data binding and keeps its Id, so Contains and GetById find the
        ''' wrapper under the source group's Id. Values are copied, so later edits to either object
        ''' do not reach the other. Selected starts False.
        ''' </summary>
        Friend Sub New(objectGroup_p As ObjectGroup)
            MyBase.New(objectGroup_p.Id)
            ' The copy runs through the overriding setters and raises PropertyChanged, but no
            ' handler can be attached while the constructor runs.
            Me.CopyValuesFrom(objectGroup_p)
        End Sub


        'SELECTED
        Private selected_lp As Boolean
        Public Property Selected() As Boolean
            Get
                Return Me.selected_lp
            End Get
            Set(ByVal value_p As Boolean)
                ' Unlike the other setters, this one raises Selected on every assignment, even
                ' when the value does not change.
                Me.selected_lp = value_p
                Me.OnPropertyChanged("Selected")
            End Set
        End Property

        'KEY
        Public Overrides Property Key() As String
            Get
                Return MyBase.Key
            End Get
            Set(value_p As String)
                ' The stored key is trimmed but the input is compared untrimmed. Assigning " Gr01
                ' " over "Gr01" raises Key although the key stays "Gr01". Assigning Nothing over
                ' an unset key also raises Key, because the getter returns an empty string, not
                ' Nothing.
                If Not Object.Equals(MyBase.Key, value_p) Then
                    MyBase.Key = value_p
                    Me.OnPropertyChanged("Key")
                End If
            End Set
        End Property

        'NAME
        Public Overrides Property Name() As String
            Get
                Return MyBase.Name
            End Get
            Set(value_p As String)
                ' Me.Name reads the same value as MyBase.Name here, and the same trimming caveat
                ' as for Key applies.
                If Not Object.Equals(Me.Name, value_p) Then
                    MyBase.Name = value_p
                    Me.OnPropertyChanged("Name")
                End If
            End Set
        End Property

        'DESCRIPTION
        Public Overrides Property Description() As String
            Get
                Return MyBase.Description
            End Get
            Set(value_p As String)
                If Not Object.Equals(MyBase.Description, value_p) Then
                    MyBase.Description = value_p
                    Me.OnPropertyChanged("Description")
                End If
            End Set
        End Property

        'REFERENCED OBJECT COUNT ITEM
        Public Overrides Property ReferencedObjectCount_ITEM() As Integer
            Get
                Return MyBase.ReferencedObjectCount_ITEM
            End Get
            Set(value_p As Integer)
                If Not Object.Equals(MyBase.ReferencedObjectCount_ITEM, value_p) Then
                    MyBase.ReferencedObjectCount_ITEM = value_p
                    Me.OnPropertyChanged("ReferencedObjectCount_ITEM")
                    ' The total has no setter of its own, so each part raises it too; bindings on
                    ' the total would otherwise show an old sum.
                    Me.OnPropertyChanged("ReferencedObjectCount")
                End If
            End Set
        End Property

        'REFERENCED OBJECT COUNT IR
        Public Overrides Property ReferencedObjectCount_IR() As Integer
            Get
                Return MyBase.ReferencedObjectCount_IR
            End Get
            Set(value_p As Integer)
                If Not Object.Equals(MyBase.ReferencedObjectCount_IR, value_p) Then
                    MyBase.ReferencedObjectCount_IR = value_p
                    Me.OnPropertyChanged("ReferencedObjectCount_IR")
                    Me.OnPropertyChanged("ReferencedObjectCount")
                End If
            End Set
        End Property

        'REFERENCED OBJECT COUNT DS
        Public Overrides Property ReferencedObjectCount_DS() As Integer
            Get
                Return MyBase.ReferencedObjectCount_DS
            End Get
            Set(value_p As Integer)
                If Not Object.Equals(MyBase.ReferencedObjectCount_DS, value_p) Then
                    MyBase.ReferencedObjectCount_DS = value_p
                    Me.OnPropertyChanged("ReferencedObjectCount_DS")
                    Me.OnPropertyChanged("ReferencedObjectCount")
                End If
            End Set
        End Property


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
        ''' <summary />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <summary>
        ''' Raises synchronously on the caller's thread. Handlers, including the BindingList
        ''' forwarding to ItemChanged, run before the setter returns.
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

        End Sub

        ''' <summary />
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public ReadOnly Property [Error]() As String Implements IDataErrorInfo.Error
            Get
                ' Joins one line per failing column in the form "Key: message". It returns an
                ' empty string when every column passes, which binding treats as no error.
                Dim errorsStringBuilder = New Text.StringBuilder()
                AddErrorForColumn(errorsStringBuilder, "Key")
                AddErrorForColumn(errorsStringBuilder, "Name")
                AddErrorForColumn(errorsStringBuilder, "Description")
                Return errorsStringBuilder.ToString()
            End Get
        End Property

        Private Sub AddErrorForColumn(errorsStringBuilder As Text.StringBuilder, columnName As String)
            ' Me(columnName) calls the default Item property below.
            Dim errorText = Me(columnName)
            If Not String.IsNullOrEmpty(errorText) Then
                errorsStringBuilder.AppendFormat("{0}: ", columnName).AppendLine(errorText)
            End If
        End Sub

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <summary>
        ''' Per-column validation. Option Compare Text makes the Select Case matches
        ''' case-insensitive, so "key" is checked like "Key". Unknown columns return an empty
        ''' string.
        ''' </summary>
        Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case "Key"
                        ' The getter turns Nothing into an empty string and the setter trims, so a
                        ' key of only spaces also counts as missing.
                        If String.IsNullOrEmpty(Me.Key) Then
                            Return "A group key is required."
                        End If
                        ' The length is measured after trimming: 128 characters pass and 129 fail.
                        If Me.Key.Length > 128 Then
                            Return "The group key is limited to 128 characters."
                        End If
                    Case "Name"
                        ' Name is never Nothing here, because its getter returns an empty string
                        ' when unset, so Length cannot throw. An empty name is allowed.
                        If Me.Name.Length > 255 Then
                            Return "The name is limited to 255 characters."
                        End If
                End Select
                Return String.Empty
            End Get
        End Property

    End Class


    ''' --------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Represents a object group.
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------
    Public Class ObjectGroup


        Implements IEquatable(Of ObjectGroup)


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates a new ObjectGroup instance with a new (random) GUID.
        ''' </summary>
        ''' --------------------------------------------------------------------------------------------
        Public Sub New()
            ' Every group gets a random Id that never changes afterwards. Equality, hashing,
            ' Contains and GetById all rely on it.
            Me.id_lp = Guid.NewGuid()
        End Sub


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates a new ObjectGroup instance.
        ''' </summary>
        ''' <param name="id_p">The unique ID of the new ObjectGroup instance.</param>
        ''' --------------------------------------------------------------------------------------------
        Public Sub New(id_p As Guid)
            ' Keeps a given Id, for example when wrapping an existing group. Nothing here checks
            ' that the Id is unique.
            Me.id_lp = id_p
        End Sub 'New


        'ID
        Private ReadOnly id_lp As Guid
        Public Overridable ReadOnly Property Id() As Guid
            Get
                Return id_lp
            End Get
        End Property


        'KEY
        Private key_lp As String
        Public Overridable Property Key() As String
            Get
                ' Never returns Nothing: an unset or empty key reads as an empty string.
                If Not String.IsNullOrEmpty(key_lp) Then
                    Return key_lp
                End If
                Return String.Empty
            End Get
            Set(value_p As String)
                ' Nothing, empty and whitespace-only input all store an empty string. Other input
                ' loses its outer white space, e.g. "  Gr03 " becomes "Gr03".
                key_lp = If(String.IsNullOrEmpty(value_p),
                    String.Empty,
                    value_p.Trim())
            End Set
        End Property


        'NAME
        Private name_lp As String
        Public Overridable Property Name() As String
            Get
                If Not String.IsNullOrEmpty(name_lp) Then
                    Return name_lp
                End If
                Return String.Empty
            End Get
            Set(value_p As String)
                name_lp = If(String.IsNullOrEmpty(value_p),
                    String.Empty,
                    value_p.Trim())
            End Set
        End Property


        'DESCRIPTION
        Private description_lp As String
        Public Overridable Property Description() As String
            Get
                If Not String.IsNullOrEmpty(description_lp) Then
                    Return description_lp
                End If
                Return String.Empty
            End Get
            Set(value_p As String)
                description_lp = If(String.IsNullOrEmpty(value_p),
                    String.Empty,
                    value_p.Trim())
            End Set
        End Property


        'REFERENCED OBJECT COUNT
        Public Overridable ReadOnly Property ReferencedObjectCount() As Integer
            Get
                ' Computed on every read from the three counts and has no backing field.
                ' Subclasses must therefore raise its change notice whenever one of the parts
                ' changes.
                Return Me.ReferencedObjectCount_ITEM + Me.ReferencedObjectCount_IR + Me.ReferencedObjectCount_DS
            End Get

        End Property

        'REFERENCED OBJECT COUNT ITEM
        Public Overridable Property ReferencedObjectCount_ITEM() As Integer


        'REFERENCED OBJECT COUNT IR
        Public Overridable Property ReferencedObjectCount_IR() As Integer

        'REFERENCED OBJECT COUNT DS
        Public Overridable Property ReferencedObjectCount_DS() As Integer


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Copies the values of one other <see cref="ObjectGroup">object</see> instance to this instance.
        ''' </summary>
        ''' <param name="objectGroup_p">The <see cref="ObjectGroup">object</see> to copy the values from.</param>
        ''' --------------------------------------------------------------------------------------------
        Public Sub CopyValuesFrom(objectGroup_p As ObjectGroup)

            ' Copies values only, and this instance keeps its own Id. Each assignment goes through
            ' the overridable setters, so on a bindable group the copy raises change notices. A
            ' Nothing argument throws NullReferenceException.
            Me.Key = objectGroup_p.Key
            Me.Name = objectGroup_p.Name
            Me.Description = objectGroup_p.Description
            Me.ReferencedObjectCount_ITEM = objectGroup_p.ReferencedObjectCount_ITEM
            Me.ReferencedObjectCount_IR = objectGroup_p.ReferencedObjectCount_IR
            Me.ReferencedObjectCount_DS = objectGroup_p.ReferencedObjectCount_DS

        End Sub

        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns the string representation of the current <see cref="ObjectGroup">object</see>.
        ''' </summary>
        ''' <returns>A <see cref="String"></see> that represents the current <see cref="ObjectGroup">object</see>.</returns>
        ''' --------------------------------------------------------------------------------------------
        Public Overrides Function ToString() As String

            ' The key comes first, then the Id in parentheses. An unset key makes the text start
            ' with a space.
            Return String.Format("{0} ({1})", Me.Key, Me.Id)

        End Function

        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether the current <see cref="ObjectGroup"></see> object is equal to another 
        ''' <see cref="ObjectGroup"></see>.
        ''' </summary>
        ''' <param name="other">An <see cref="ObjectGroup"></see> object to compare with this object.</param>
        ''' <returns>True if the current object is equal to the <paramref name="other">other</paramref> parameter, False otherwise.</returns>
        ''' --------------------------------------------------------------------------------------------
        Public Overloads Function Equals(other As ObjectGroup) As Boolean Implements IEquatable(Of ObjectGroup).Equals

            If Object.ReferenceEquals(Nothing, other) Then
                Return False
            End If

            If Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            ' Two groups are equal only when the Id and every stored value match, so two copies of
            ' one group stop being equal once a name is edited. Selected belongs to the subclass
            ' and is not compared. The backing fields are read directly, which bypasses any
            ' overrides.
            Return Me.id_lp.Equals(other.id_lp) _
                AndAlso Me.StringsAreEqual(Me.key_lp, other.key_lp) _
                AndAlso Me.StringsAreEqual(Me.name_lp, other.name_lp) _
                AndAlso Me.StringsAreEqual(Me.description_lp, other.description_lp) _
                AndAlso Me.ReferencedObjectCount_ITEM = other.ReferencedObjectCount_ITEM _
                AndAlso Me.ReferencedObjectCount_IR = other.ReferencedObjectCount_IR _
                AndAlso Me.ReferencedObjectCount_DS = other.ReferencedObjectCount_DS

        End Function


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether the specified strings are equal.
        ''' </summary>
        ''' <param name="string1">The first string.</param>
        ''' <param name="string2">The second string.</param>
        ''' <returns>True if the strings are equal, False otherwise.</returns>
        ''' --------------------------------------------------------------------------------------------
        Private Function StringsAreEqual(string1 As String, string2 As String) As Boolean

            ' Nothing and an empty string count as equal.
            If String.IsNullOrEmpty(string1) Then
                Return String.IsNullOrEmpty(string2)
            End If

            ' The comparison is ordinal and case-sensitive, and Option Compare Text does not
            ' change it, so "gr01" and "Gr01" differ here.
            Return string1.Equals(string2, StringComparison.Ordinal)

        End Function

        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Indicates whether the current <see cref="ObjectGroup"></see> object is equal to another 
        ''' <see cref="Object"></see>.
        ''' </summary>
        ''' <param name="obj">An <see cref="Object"></see> to compare with this object.</param>
        ''' <returns>True if the current object is equal to the <paramref name="obj">other</paramref> parameter, False otherwise.</returns>
        ''' --------------------------------------------------------------------------------------------
        Public Overrides Function Equals(obj As Object) As Boolean

            If Object.ReferenceEquals(Nothing, obj) Then
                Return False
            End If

            If Object.ReferenceEquals(Me, obj) Then
                Return True
            End If

            ' TryCast gives Nothing for any other type, and the typed overload answers Nothing
            ' with False.
            Return Me.Equals(TryCast(obj, ObjectGroup))

        End Function


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns the hash code for the current <see cref="ObjectGroup"></see>.
        ''' </summary>
        ''' <returns>The hash code for the current object.</returns>
        ''' --------------------------------------------------------------------------------------------
        Public Overrides Function GetHashCode() As Integer

            ' Hashes the Id only. The Id is read-only, so the hash stays stable while other values
            ' are edited, and equal groups always share it.
            Return Me.id_lp.GetHashCode()

        End Function


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Shared Operator =(left As ObjectGroup, right As ObjectGroup) As Boolean

            ' Object.Equals handles Nothing on either side before it calls the overridden Equals,
            ' so both Nothing gives True and the operators never throw.
            Return Object.Equals(left, right)
        End Operator

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Shared Operator <>(left As ObjectGroup, right As ObjectGroup) As Boolean

            Return Not [Object].Equals(left, right)
        End Operator

    End Class


    ''' --------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Represents a list of <see cref="BindableObjectGroup">BindableObjectGroups</see>.
    ''' </summary>
    ''' --------------------------------------------------------------------------------------------
    Public Class BindableObjectGroups
        Inherits BindingList(Of BindableObjectGroup)


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates a new <see cref="BindableObjectGroups"></see> instance.
        ''' </summary>
        ''' --------------------------------------------------------------------------------------------
        Public Sub New()

            ' BindableObjectGroup has no public parameterless constructor, so new rows depend on
            ' OnAddingNew supplying the object.
            Me.AllowEdit = True
            Me.AllowNew = True
            Me.AllowRemove = True

        End Sub


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Sub New(objectGroups As IEnumerable(Of ObjectGroup))
            Me.New()
            ' List change events are off during the bulk load. The initial groups therefore raise
            ' neither ListChanged nor ObjectGroupAdded, and no Reset is sent afterwards.
            Me.RaiseListChangedEvents = False
            For Each objectGroup_ In objectGroups
                ' Each source group is wrapped in a new instance, so edits made in the list do not
                ' reach the source objects.
                MyBase.Add(New BindableObjectGroup(objectGroup_))
            Next
            Me.RaiseListChangedEvents = True
        End Sub


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Function Contains(objectGroup_p As ObjectGroup) As Boolean

            ' Matches by Id only, unlike Equals, so an edited copy of a group still counts as
            ' contained. A Nothing argument throws.
            Return Me.Items.Any(Function(x) x.Id = objectGroup_p.Id)

        End Function


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns the <see cref="ObjectGroup">object group</see> with the specified ID.
        ''' </summary>
        ''' <param name="objectGroupId_p">The unique ID of the <see cref="ObjectGroup">object group</see> to
        ''' return.</param>
        ''' <returns>The <see cref="ObjectGroup">object group</see> with the specified ID.</returns>
        ''' <exception cref="System.InvalidOperationException">
        ''' Thrown if an object group with the specified ID does not exist.
        ''' </exception>
        ''' --------------------------------------------------------------------------------------------
        Public Function GetById(objectGroupId_p As Guid) As BindableObjectGroup

            ' Single also throws when two groups share the Id, not only when no group has it.
            Return Me.Items.Single(Function(x) x.Id = objectGroupId_p)
        End Function


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Adds a new <see cref="BindableObjectGroup">object group</see> to the collection.
        ''' </summary>
        ''' <param name="objectGroup">The <see cref="BindableObjectGroup">object group</see> to add.</param>
        ''' --------------------------------------------------------------------------------------------
        Public Overloads Sub Add(objectGroup As ObjectGroup)
            ' The list stores a new wrapper, not the instance passed in, and ObjectGroupAdded
            ' reports the wrapper.
            MyBase.Add(New BindableObjectGroup(objectGroup))
        End Sub

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Protected Overrides Sub OnAddingNew(e As AddingNewEventArgs)
            ' Runs on AddNew, for example when a grid starts a new row. The new group gets a
            ' random Id and the next numbered key. CType is needed because the key function
            ' returns Object.
            Dim newObjectGroup = New ObjectGroup With {.Key = CType(GetNextObjectGroupKey(), String)}
            e.NewObject = New BindableObjectGroup(newObjectGroup)
            MyBase.OnAddingNew(e)

        End Sub

        Private Function GetNextObjectGroupKey() As Object

            ' Takes the trailing run of digits of every key, whatever comes before it: "Gr12"
            ' gives 12, "A1B23" gives 23, and "Gr" or "12a" give nothing. Runs longer than eight
            ' digits are skipped, which keeps Integer.Parse below Integer.MaxValue.
            Dim existingObjectGroupKeys = (From objectGroup In Me.Items
                                           Let groupKey = objectGroup.Key
                                           Let numberMatch = System.Text.RegularExpressions.Regex.Match(groupKey, "^.*?(?<number>\d+)$")
                                           Where numberMatch.Success
                                           Let numberText = numberMatch.Groups("number").Value
                                           Where numberText.Length <= 8
                                           Select Integer.Parse(numberText)).ToList()

            ' Keys "Gr01", "Gr07" and "X3" give a maximum of 7, so the result is 8. An empty list
            ' or a list with no numbered keys gives 1.
            Dim maxNumber = If(existingObjectGroupKeys.Any(), existingObjectGroupKeys.Max(), 0) + 1
            ' The format pads to two digits only: 8 gives "Gr08" and 100 gives "Gr100".
            Return String.Format("Gr{0:00}", maxNumber)

        End Function


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the ListChanged event.
        ''' </summary>
        ''' <param name="e">A <see cref="ListChangedEventArgs"></see> that contains the event data.</param>
        ''' --------------------------------------------------------------------------------------------
        Protected Overrides Sub OnListChanged(e As ListChangedEventArgs)

            ' Translates list changes into the typed events before the base call, so the typed
            ' events fire ahead of ListChanged handlers. Reset is not forwarded, so Clear and Sort
            ' raise no typed events.
            Select Case e.ListChangedType
                Case ListChangedType.ItemAdded
                    Me.OnObjectGroupAdded(Me.Items(e.NewIndex))
                Case ListChangedType.ItemChanged
                    ' The descriptor is Nothing when a whole item is replaced through the indexer,
                    ' so ChangedPropertyName can be Nothing.
                    Dim changedPropertyName = If(e.PropertyDescriptor IsNot Nothing,
                        e.PropertyDescriptor.Name,
                        Nothing)
                    Me.OnObjectGroupChanged(Me.Items(e.NewIndex), changedPropertyName)
                Case ListChangedType.ItemDeleted
                    ' The item is already gone from Items at this point, so the group captured in
                    ' RemoveItem is used instead of the index.
                    Me.OnObjectGroupRemoved(Me.lastRemovedObjectGroup)
            End Select

            MyBase.OnListChanged(e)

        End Sub


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the RemoveItem event.
        ''' </summary>
        ''' <param name="index">Indicates the index of the item to remove.</param>
        ''' --------------------------------------------------------------------------------------------
        Protected Overrides Sub RemoveItem(index As Integer)

            ' Must be captured before the base call, because the base removes the item and raises
            ' ItemDeleted within that call. The field keeps the last removed group afterwards.
            Me.lastRemovedObjectGroup = Me.Items(index)
            MyBase.RemoveItem(index)

        End Sub
        Private lastRemovedObjectGroup As BindableObjectGroup


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Event ObjectGroupAdded As ObjectGroupAddedEventHandler

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Delegate Sub ObjectGroupAddedEventHandler(sender As Object, e As BindableObjectGroupsChangedEventArgs)

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Protected Overridable Sub OnObjectGroupAdded(objectGroup_p As BindableObjectGroup)

            RaiseEvent ObjectGroupAdded(Me, New BindableObjectGroupsChangedEventArgs(objectGroup_p))

        End Sub


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Event ObjectGroupChanged As ObjectGroupChangedEventHandler

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Delegate Sub ObjectGroupChangedEventHandler(sender As Object, e As BindableObjectGroupsChangedEventArgs)

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Protected Overridable Sub OnObjectGroupChanged(objectGroup_p As BindableObjectGroup, changedPropertyName As String)

            RaiseEvent ObjectGroupChanged(Me, New BindableObjectGroupsChangedEventArgs(objectGroup_p, changedPropertyName))

        End Sub


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Event ObjectGroupRemoved As ObjectGroupRemovedEventHandler

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Public Delegate Sub ObjectGroupRemovedEventHandler(sender As Object, e As BindableObjectGroupsChangedEventArgs)

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        Protected Overridable Sub OnObjectGroupRemoved(objectGroup_p As BindableObjectGroup)

            RaiseEvent ObjectGroupRemoved(Me, New BindableObjectGroupsChangedEventArgs(objectGroup_p))

        End Sub


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Sorts the list.
        ''' </summary>
        ''' --------------------------------------------------------------------------------------------
        Public Sub Sort()
            ' Passes no property. ApplySortCore always sorts ascending by key, whatever arguments
            ' it receives.
            CType(Me, IBindingList).ApplySort(Nothing, ListSortDirection.Ascending)
        End Sub


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the ApplySort event.
        ''' </summary>
        ''' <param name="prop">A <see cref="PropertyDescriptor"></see> that describes the property to
        ''' sort by.</param>
        ''' <param name="direction">A <see cref="ListSortDirection"></see> that indicates the sorting
        ''' direction.</param>
        ''' --------------------------------------------------------------------------------------------
        Protected Overrides Sub ApplySortCore(prop As PropertyDescriptor, direction As ListSortDirection)

            ' Items is the list the BindingList wraps, and only a List(Of T) can be sorted in
            ' place. For any other list nothing happens and no event is raised.
            Dim groupList = TryCast(Me.Items, List(Of BindableObjectGroup))
            If groupList IsNot Nothing Then
                ' Sorts as text, not by number, and ignores case. "Gr02" comes before "Gr10"
                ' thanks to the zero padding, but "Gr100" sorts before "Gr11". List.Sort is not
                ' stable, so groups with equal keys may change places.
                groupList.Sort(Function(g1, g2) String.Compare(g1.Key, g2.Key, StringComparison.InvariantCultureIgnoreCase))

                If Me.RaiseListChangedEvents Then
                    ' A single Reset tells bound controls to reread every row, since most
                    ' positions may have changed. It passes through OnListChanged, which forwards
                    ' no typed event for Reset.
                    Me.OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
                End If
            End If

        End Sub

        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles the RemoveSort event.
        ''' </summary>
        ''' --------------------------------------------------------------------------------------------
        Protected Overrides Sub RemoveSortCore()
            'Not implemented.
        End Sub


        ''' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a value indicating whether sorting is supported.
        ''' </summary>
        ''' --------------------------------------------------------------------------------------------
        Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
            Get
                ' Reports sorting as supported, but ApplySortCore ignores the column and direction
                ' a bound control asks for.
                Return True
            End Get
        End Property


#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
        ''' <summary>
        ''' Carries the affected group and, for changes, the property name. ChangedPropertyName is
        ''' Nothing for additions, removals and item replacement.
        ''' </summary>
        Public Class BindableObjectGroupsChangedEventArgs
            Inherits EventArgs


            Public Sub New(objectGroup_p As BindableObjectGroup)
                Me.New(objectGroup_p, Nothing)
            End Sub


            Public Sub New(objectGroup_p As BindableObjectGroup, changedPropertyName_p As String)
                MyBase.New()

                Me.objectGroup_lp = objectGroup_p
                Me.changedPropertyName_lp = changedPropertyName_p

            End Sub


            Private ReadOnly objectGroup_lp As BindableObjectGroup
            Public ReadOnly Property ObjectGroup() As BindableObjectGroup
                Get
                    Return objectGroup_lp
                End Get
            End Property


            Private ReadOnly changedPropertyName_lp As String
            Public ReadOnly Property ChangedPropertyName() As String
                Get
                    Return changedPropertyName_lp
                End Get
            End Property


        End Class

    End Class

End Namespace
