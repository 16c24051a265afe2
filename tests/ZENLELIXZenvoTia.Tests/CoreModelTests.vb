Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

' WinForms under Mono must not run on several test threads at once (X11 crashes): one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Starts the library as a host program does: application, program control, object model.</summary>
Public Class CoreFixture
    ''' <summary>
    ''' Every call re-initialises the shared xApplication and builds a new program control and
    ''' object model, so each test starts from a fresh model.
    ''' </summary>
    Public Shared Function NewModel() As cObjectModel
        ' Set first, so it is already in effect when InitializeApplication runs.
        xGlobal.ProgramForRelease = True
        xApplication.InitializeApplication()
        xApplication.ProgramControl = New cProgramControl
        xApplication.ProgramControl.SetNewObjectModel()
        ' New models record no undo until the host turns it on.
        xApplication.ObjectModel.ForgetUndo = False
        Return xApplication.ObjectModel
    End Function

    ''' <summary>Adds assignment sets through the model's undo, as the define dialogs do.</summary>
    Public Shared Function AddSet(model As cModel, notes As String) As Integer
        Dim index As Integer
        ' The addition becomes an undo step named Add. "Set" prefixes the generated name, and
        ' cUndoAdd fills index with the new set's position.
        model.StartNextUndo("Add").Add(New cUndoAdd(model.AssignSets, New cAssignSet With {.Notes = notes}, "Set", index))
        Return index
    End Function
End Class

''' <summary>Message kinds a host program exposes to the type changer.</summary>
Public Class TypeTextAttribute : Inherits cClassTypeTextAttributeBase
    Public Sub New(text As String)
        MyBase.New(text)
    End Sub
    ''' <summary>
    ''' Reports this subclass as the attribute type. The type changer test expects the texts given
    ''' with it, Host Error and Host Warning, as its description list.
    ''' </summary>
    Protected Overrides ReadOnly Property MyType As Type
        Get
            Return GetType(TypeTextAttribute)
        End Get
    End Property
End Class
<TypeText("Host Error")> Public Class cHostError : Inherits cMessageError
End Class
<TypeText("Host Warning")> Public Class cHostWarning : Inherits cMessageWarning
End Class

''' <summary>The least a host program writes for an assignment kind.</summary>
Public Class cPlainAssign : Inherits cGeometricObjectAssignBase
    Public Sub New()
        MyBase.New(True)
    End Sub
    ''' <summary>
    ''' The class holds no state of its own, so a new instance serves as the clone.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
        Return New cPlainAssign
    End Function
End Class

<Collection("ZenvoTia core")>
Public Class CoreModelTests
    <Fact>
    Public Sub AssignmentTellsItsCallerItHasNoTableDisplayType()
        CoreFixture.NewModel()
        ' Both ByRef values start non-empty, so the assertions show that the call overwrote them
        ' with Nothing and None.
        Dim programDefined As Type = GetType(cAssignSet)
        Dim userDefined = cUserTableItemCollection.eTableType.AllTables
        Call New cPlainAssign().GetTableDisplayType(programDefined, userDefined)
        Assert.Null(programDefined)
        Assert.Equal(cUserTableItemCollection.eTableType.None, userDefined)
    End Sub

    <Fact>
    Public Sub ChildMovedToAContainerThatIsNotThereStaysAlive()
        Dim model = CoreFixture.NewModel()
        Dim sets = model.AssignSets
        ' child is kept by reference so its Alive flag can be checked after each refused move.
        Dim child = sets(CoreFixture.AddSet(model, "child"))
        Dim moved As cModelBase = Nothing
        ' A container in the model's named collection, asked for a name that is not in it.
        Assert.False(sets(CoreFixture.AddSet(model, "owner")).CheckIfSubCollectionItemToBeSwapped("NoSuchSet", Nothing, "AssignSets", child, moved))
        ' A refused move must not kill the item it was asked to move.
        Assert.True(child.Alive)
        ' A container with no named collection above it.
        Assert.False(New cAssignSet().CheckIfSubCollectionItemToBeSwapped("NoSuchSet", Nothing, "AssignSets", child, moved))
        Assert.True(child.Alive)
    End Sub

    <Fact>
    Public Sub NamedCollectionAddRenameDeleteUndoRedo()
        Dim model = CoreFixture.NewModel()
        Dim sets = model.AssignSets
        Dim i = CoreFixture.AddSet(model, "first")
        Dim firstName = sets(i).Name
        ' Names generated through AddSet start with the "Set" prefix passed to cUndoAdd.
        Assert.StartsWith("Set", firstName)
        Assert.Equal(i, sets.GetIndex(firstName))

        ' The step is recorded before the change, so Undo can restore the old name.
        model.StartNextUndo("Rename").Add(New cUndoAboutToModify(sets, i))
        sets(i).Name = "Renamed"
        Assert.Equal(i, sets.GetIndex("Renamed"))
        ' Killing marks the set dead without removing it, so index i stays valid for the following
        ' checks.
        model.StartNextUndo("Delete").Add(New cUndoKill(sets, i))
        Assert.False(sets(i).Alive)

        ' The three undos take back Delete, Rename and Add in reverse order; Redo then replays
        ' Add, leaving Rename as the next step to redo.
        model.Undo()
        Assert.True(sets(i).Alive)
        Assert.Equal("Renamed", sets(i).Name)
        model.Undo()
        Assert.Equal(firstName, sets(i).Name)
        model.Undo()
        Assert.False(sets(i).Alive)
        model.Redo()
        Assert.True(sets(i).Alive)
        Dim redoName As String = ""
        Assert.True(model.CanRedo(redoName))
        Assert.Equal("&Redo Rename", redoName)
        ' A second set renamed to a name in use is refused and keeps its own name in the index.
        Dim j = CoreFixture.AddSet(model, "second")
        Dim secondName = sets(j).Name
        ' A name already in use throws an ArgumentException or a subclass of it.
        Assert.ThrowsAny(Of ArgumentException)(Sub() sets(j).Name = firstName)
        ' The refused rename must not disturb the name index.
        Assert.Equal(j, sets.GetIndex(secondName))
    End Sub

    <Fact>
    Public Sub PropertyUndoRecordedTwiceInAGroupKeepsTheFirstValue()
        CoreFixture.NewModel()
        Dim assignSet As New cAssignSet With {.Notes = "first"}
        Dim group As New cUndoGroup("Edit")
        group.Add(New cUndoAboutToModify(assignSet, "Notes"))
        assignSet.Notes = "second"
        ' A second record for the same object and property is merged into the first. The group
        ' still holds one entry, and Undo restores "first" rather than "second".
        group.Add(New cUndoAboutToModify(assignSet, "Notes"))
        assignSet.Notes = "third"
        Assert.Equal(1, group.Count)
        group.Undo()
        Assert.Equal("first", assignSet.Notes)
    End Sub

    <Fact>
    Public Sub ResetChangesPutsBackTheEditedItem()
        Dim model = CoreFixture.NewModel()
        Dim sets = model.AssignSets
        Dim i = CoreFixture.AddSet(model, "before")
        Dim reset As New cResetChanges
        ' Takes a snapshot of the set before its notes change.
        reset.AboutToChange(sets(i))
        sets(i).Notes = "after"
        ' Registers the change for index i; reset(i) then reports i as changed, and ResetChanges
        ' puts the snapshot back.
        Assert.True(reset.AddUndoModified(sets, i))
        Assert.True(reset(i))
        Assert.True(reset.ResetChanges(sets, i))
        Assert.Equal("before", sets(i).Notes)
    End Sub

    <Fact>
    Public Sub FactoryAndTypeChangerReplaceObjectInCollection()
        Dim model = CoreFixture.NewModel()
        ' The factory builds an object from its type's full name.
        Dim made = cObjectFactory.NewModelObject(GetType(cAssignSet).FullName)
        Assert.IsType(Of cAssignSet)(made)

        ' The host registers its assembly once.
        If Not cObjectFactory.AssemblyList.Any(Function(t) t.Assembly Is GetType(cHostError).Assembly) Then
            cObjectFactory.InitializeAssemblyList({GetType(cHostError)})
        End If
        model.Messages.Add(New cHostError())
        Dim changer As New cTypeChanger(Of cMessage)(model.Messages(0))
        changer.AddType(Of cHostError)()
        changer.AddType(Of cHostWarning)()
        Assert.Equal({"Host Error", "Host Warning"}, changer.GetDescriptionList())
        ' A type from the host's assembly is found again by the factory.
        Assert.Same(GetType(cHostError), cObjectFactory.Clone(GetType(cHostError)))
        ' With the collection given, SetCurrentType replaces the item in place, and the new
        ' object's Container is that collection.
        changer.SetChangeCollection(model.Messages)
        changer.SetCurrentType("Host Warning")
        Assert.IsType(Of cHostWarning)(model.Messages(0))
        Assert.Same(model.Messages, model.Messages(0).Container)
        ' The replaced object changes again, and the type list survives a language change.
        changer.SetCurrentType("Host Error")
        Assert.IsType(Of cHostError)(model.Messages(0))
        ' A value that is not a cMessage, set through the collection interface, is refused.
        Assert.Throws(Of InvalidCastException)(Sub() DirectCast(model.Messages, IBaseCollection)(0) = New cAssignSet())
        Assert.IsType(Of cHostError)(model.Messages(0))
        ' Called by its spelling as it stands.
        xApplication.ChangeLangauge()
        Assert.Equal({"Host Error", "Host Warning"}, changer.GetDescriptionList())
    End Sub

    <Fact>
    Public Sub CleanKeepsTheNameIndexOfTheItemsThatMoveUp()
        Dim model = CoreFixture.NewModel()
        Dim sets = model.AssignSets
        Dim first = CoreFixture.AddSet(model, "first")
        Dim second = CoreFixture.AddSet(model, "second")
        Dim secondName = sets(second).Name
        ' An item added through AddSet reports the collection it belongs to.
        Assert.Same(sets, sets(second).ModelCollection)
        model.StartNextUndo("Delete").Add(New cUndoKill(sets, first))
        ' Clean drops the killed first set, so second moves up to position 0, and its name must
        ' now map to that new position.
        sets.Clean()
        Assert.Equal(0, sets.GetIndex(secondName))
        Assert.Equal("second", sets(sets.GetIndex(secondName)).Notes)
    End Sub

    <Fact>
    Public Sub PropertyPathOfACapturedObjectLeavesOutTheClosure()
        Dim assignSet As New cAssignSet With {.Notes = "n"}
        ' assignSet is a captured local, so the expression reaches it through a closure. The
        ' expected path keeps only the property chain, Notes.Length.
        Assert.Equal("Notes.Length", cReflectionHelper.GetPropertyNameFull(Function() assignSet.Notes.Length))
    End Sub

    <Fact>
    Public Sub DesignValueCopyKeepsTheVariesFlags()
        Dim source As New cDesignInteger With {.SpecifiedValue = 4, .Varies = True, .AllowVaries = True, .ProgramDeterminedValueVaries = True}
        ' The copy constructor must carry over the value and all three Varies flags; the Double
        ' and Boolean variants are checked for one flag each.
        Dim copy As New cDesignInteger(source)
        Assert.Equal(4, copy.SpecifiedValue)
        Assert.Equal({True, True, True}, {copy.Varies, copy.AllowVaries, copy.ProgramDeterminedValueVaries})
        Dim d As New cDesignDouble With {.AllowVaries = True}
        Assert.True(New cDesignDouble(d).AllowVaries)
        Dim b As New cDesignBoolean With {.Varies = True}
        Assert.True(New cDesignBoolean(b).Varies)
    End Sub

    <Fact>
    Public Sub LengthToleranceInMillimetresFollowsTheTemplateLength()
        Dim model = CoreFixture.NewModel()
        model.DatabaseUnits = New cUnits With {.Length = cUnits.eLength.mm, .Force = cUnits.eForce.N, .Temperature = cUnits.eTemperature.C}
        Dim dimensions As New cDimensions(False)
        dimensions.Container = model
        ' Container is set first, so Initialize derives the tolerances from the model's millimetre
        ' units.
        dimensions.Initialize()
        ' 0.001 x the 1000 mm template length, not the 1/120 ft meant for feet.
        Assert.Equal(1.0, dimensions.LengthTol, 9)
        ' 0.1 × the 1000 mm template length gives 100.
        Assert.Equal(100.0, dimensions.CuttingPlaneTol, 9)
    End Sub
End Class

<Collection("ZenvoTia core")>
Public Class CoreStreamTests
    Private Shared Function MakeSet() As cAssignSet
        CoreFixture.NewModel()
        ' The notes hold <, >, & and quotes, so the round trip tests XML escaping.
        Dim s As New cAssignSet With {.Notes = "north <wall> & ""roof"""}
        s.Name = "Set A"
        Return s
    End Function

    <Fact>
    Public Sub XmlStreamRoundTrip()
        Dim original = MakeSet()
        Dim writer As New cXMLStream.cWriter()
        original.Write(writer)
        ' Closed before writer.Data is read, so the output is complete.
        writer.Close()
        Dim copy As New cAssignSet
        Dim reader As New cXMLStream.cReader(writer.Data)
        copy.Read(reader)
        Assert.Equal(original.Name, copy.Name)
        Assert.Equal(original.Notes, copy.Notes)
    End Sub

    <Fact>
    Public Sub XmlStreamRoundTripOfANothingStringAndANothingObject()
        CoreFixture.NewModel()
        Dim writer As New cXMLStream.cWriter()
        writer.WriteStart("values")
        ' The typed Nothing values pick the String and cModelBase overloads of Write.
        writer.Write("s", CStr(Nothing))
        writer.Write("o", CType(Nothing, cModelBase))
        writer.WriteEnd()
        writer.Close()
        Dim reader As New cXMLStream.cReader(writer.Data)
        ' Both targets start non-null, so the Null assertions show that Read overwrote them.
        Dim s As String = "", o As New cAssignSet
        reader.ReadStart()
        reader.Read("s", s)
        reader.Read("o", o)
        Assert.Null(s)
        Assert.Null(o)
    End Sub

    <Fact>
    Public Sub XmlStreamRoundTripOfNumbersUnderACommaCultureAndANullableByte()
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        ' German culture writes a comma as the decimal separator. 0.1 + 0.2 = 0.30000000000000004
        ' must still read back exactly, which needs culture-independent, full-precision text.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim writer As New cXMLStream.cWriter()
            writer.WriteStart("values")
            writer.Write("d", 0.1 + 0.2)
            writer.Write("s", 1.5F)
            writer.Write("b", New Byte?(200))
            writer.WriteEnd()
            writer.Close()
            Dim reader As New cXMLStream.cReader(writer.Data)
            Dim d As Double, f As Single, b As Byte?
            reader.ReadStart()
            reader.Read("d", d)
            reader.Read("s", f)
            reader.Read("b", b)
            Assert.Equal(0.1 + 0.2, d)
            Assert.Equal(1.5F, f)
            Assert.Equal(New Byte?(200), b)
        Finally
            ' Restores the culture in Finally, so later tests on this thread are unaffected even
            ' if an assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ZippedStreamRoundTripOfModelCollection()
        Dim model = CoreFixture.NewModel()
        CoreFixture.AddSet(model, "one")
        ' A set with Nothing notes checks that a null string survives the compressed round trip.
        CoreFixture.AddSet(model, Nothing)
        Dim writer As New cZippedStream.cWriter()
        ' The casts expect the writer to stack a GZipStream on a MemoryStream; the bytes are then
        ' taken from the MemoryStream.
        Dim zip = DirectCast(writer.BaseStream, GZipStream)
        Dim memory = DirectCast(zip.BaseStream, MemoryStream)
        model.AssignSets.Write(writer)
        writer.Close()
        ' MemoryStream.ToArray still works after the stream has been closed.
        Dim bytes = memory.ToArray()
        Assert.Equal(&H1F, CInt(bytes(0)))  ' gzip magic

        Dim copy As New cAssignSetCollection
        ' Reads back through a fresh decompressing stream over the same bytes.
        copy.Read(New cZippedStream.cReader(New GZipStream(New MemoryStream(bytes), CompressionMode.Decompress)))
        Assert.Equal(model.AssignSets.Count, copy.Count)
        Assert.Equal(model.AssignSets(0).Name, copy(0).Name)
        Assert.Equal("one", copy(0).Notes)
        Assert.Null(copy(1).Notes)
    End Sub
End Class
