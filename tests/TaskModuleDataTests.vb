Imports System.IO
Imports Xunit
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams
Imports RALVONO.TaskModuleInterface
Imports RALVONO.TaskModuleInterfaceObject

' J12: 001's data classes, saved to and loaded from streams.
Public Class TaskModuleDataTests

    ''' <summary>
    ''' Checks that the exception message carries the given reference code, as matched by
    ''' UserMessages.
    ''' </summary>
    Private Shared Function HasReference(ByVal i_Exception As Exception, ByVal i_Reference As String) As Boolean
        Return UserMessages.UserMessageContainsGivenReference(i_Exception.Message, i_Reference)
    End Function

    <Fact>
    Public Sub TaskVariantsAndResultItems_LoadBackEqual()
        Dim l_Variants As New TaskVariants()
        l_Variants.Add(New TaskVariant With {.Name = "Easy", .Description = "Numbers up to 10"})
        l_Variants.Add(New TaskVariant With {.Name = "Hard", .Description = ""})
        Dim l_Item As New TaskResultItem With {.TypeID = Guid.NewGuid(), .GroupName = "Run", .Name = "Attempts", .Description = "Guesses",
            .DisplayFormat = TaskResultItemDisplayFormat.AOutOfB, .Precision = 2, .Units = "tries", .UnitsBeforeAfter = TaskResultItemUnitsBeforeAfter.After,
            .IncludeSpace = True, .GoodDirection = TaskResultItemGoodDirection.Low, .FormatID = Guid.NewGuid(), .WasRun = True, .DisplayAtEnd = True}
        ' The two integers written here become the item's payload. After loading, they are
        ' compared as raw bytes.
        StreamMethods.StreamSave_Integer(l_Item.Stream, 3)
        StreamMethods.StreamSave_Integer(l_Item.Stream, 4)
        Dim l_Items As New TaskResultItems()
        l_Items.Add(l_Item)

        ' Both collections go into one stream, one after the other. Loading them in the same order
        ' shows that each load stops exactly at its own end.
        Dim l_Stream As New MemoryStream()
        l_Variants.SaveToStream(l_Stream)
        l_Items.SaveToStream(l_Stream)
        l_Stream.Position = 0
        Dim l_LoadedVariants As New TaskVariants(), l_LoadedItems As New TaskResultItems()
        l_LoadedVariants.LoadFromStream(l_Stream)
        l_LoadedItems.LoadFromStream(l_Stream)

        Assert.Equal(New String() {"Easy|Numbers up to 10", "Hard|"}, l_LoadedVariants.Select(Function(i_Variant) i_Variant.Name & "|" & i_Variant.Description).ToArray())
        Dim l_Loaded As TaskResultItem = l_LoadedItems.Single()
        ' The thirteen properties are compared as object arrays, so a single Assert.Equal reports
        ' any mismatch.
        Assert.Equal(New Object() {l_Item.TypeID, "Run", "Attempts", "Guesses", TaskResultItemDisplayFormat.AOutOfB, 2, "tries", TaskResultItemUnitsBeforeAfter.After, True, TaskResultItemGoodDirection.Low, l_Item.FormatID, True, True},
                     New Object() {l_Loaded.TypeID, l_Loaded.GroupName, l_Loaded.Name, l_Loaded.Description, l_Loaded.DisplayFormat, l_Loaded.Precision, l_Loaded.Units, l_Loaded.UnitsBeforeAfter, l_Loaded.IncludeSpace, l_Loaded.GoodDirection, l_Loaded.FormatID, l_Loaded.WasRun, l_Loaded.DisplayAtEnd})
        ' Both streams are cast to MemoryStream, which these items are expected to hold.
        Assert.Equal(CType(l_Item.Stream, MemoryStream).ToArray(), CType(l_Loaded.Stream, MemoryStream).ToArray())
    End Sub

    <Fact>
    Public Sub OtherFormats_GiveE919AndLeaveNoHalfLoadedItem()
        Dim l_Other As New MemoryStream()
        ' A stream that starts with a random GUID is not data that these loaders wrote, so both
        ' reject it with E919.
        StreamMethods.StreamSave_GUID(l_Other, Guid.NewGuid())
        ' Each AddressOf binds to a new instance, so neither load sees data left over from the
        ' other.
        For Each l_Load As Action(Of Stream) In {New Action(Of Stream)(AddressOf New TaskVariants().LoadFromStream), New Action(Of Stream)(AddressOf New TaskResultItems().LoadFromStream)}
            ' The position is reset because the failed load before this one may have moved it.
            l_Other.Position = 0
            Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() l_Load(l_Other)), "E919"))
        Next

        Dim l_Item As New TaskResultItem With {.Name = "kept?"}
        l_Other.Position = 0
        Assert.Throws(Of ApplicationException)(Sub() l_Item.LoadFromStream(l_Other))
        ' After the failed load, Name is "" rather than the "kept?" set before it.
        Assert.Equal("", l_Item.Name)
    End Sub

    <Fact>
    Public Sub InterceptValueInformation_ReadsEachDisplayFormat()
        Dim l_Stream As New MemoryStream()
        ' The five values are read in this order by the four calls below: one Boolean, one
        ' Integer, one Single, then two Integers for AOutOfB.
        StreamMethods.StreamSave_Boolean(l_Stream, True)
        StreamMethods.StreamSave_Integer(l_Stream, 42)
        StreamMethods.StreamSave_Single(l_Stream, 0.75F)
        StreamMethods.StreamSave_Integer(l_Stream, 3)
        StreamMethods.StreamSave_Integer(l_Stream, 5)
        l_Stream.Position = 0
        Dim l_Boolean As Boolean, l_A As Integer, l_B As Integer, l_Float As Single

        ' Each call reads only what its display format needs and moves the stream on by that
        ' amount.
        TaskModuleInterfaceObject.Common.InterceptValueInformation(True, l_Stream, TaskResultItemDisplayFormat.BooleanPassFail, l_Boolean, l_A, l_B, l_Float)
        Assert.True(l_Boolean)
        TaskModuleInterfaceObject.Common.InterceptValueInformation(True, l_Stream, TaskResultItemDisplayFormat.Integer, l_Boolean, l_A, l_B, l_Float)
        ' The Integer call returns False for the Boolean output, which the previous call had set
        ' to True.
        Assert.Equal(New Object() {False, 42}, New Object() {l_Boolean, l_A})
        TaskModuleInterfaceObject.Common.InterceptValueInformation(True, l_Stream, TaskResultItemDisplayFormat.Percentage, l_Boolean, l_A, l_B, l_Float)
        Assert.Equal(0.75F, l_Float)
        TaskModuleInterfaceObject.Common.InterceptValueInformation(True, l_Stream, TaskResultItemDisplayFormat.AOutOfB, l_Boolean, l_A, l_B, l_Float)
        Assert.Equal(New Integer() {3, 5}, New Integer() {l_A, l_B})

        ' Not run, or shown by a viewer: nothing is read.
        Dim l_Position As Long = l_Stream.Position
        TaskModuleInterfaceObject.Common.InterceptValueInformation(False, l_Stream, TaskResultItemDisplayFormat.Integer, l_Boolean, l_A, l_B, l_Float)
        TaskModuleInterfaceObject.Common.InterceptValueInformation(True, l_Stream, TaskResultItemDisplayFormat.UseViewer, l_Boolean, l_A, l_B, l_Float)
        ' The position is unchanged because neither call read anything.
        Assert.Equal(l_Position, l_Stream.Position)
        ' l_A is 0 rather than the 3 from the AOutOfB call, so these calls also clear the outputs
        ' they do not read.
        Assert.Equal(0, l_A)

        ' 99 is not a defined display format, and the call raises an error with reference P918.
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Sub() TaskModuleInterfaceObject.Common.InterceptValueInformation(True, l_Stream, CType(99, TaskResultItemDisplayFormat), l_Boolean, l_A, l_B, l_Float))
        Assert.True(HasReference(l_Ex, "P918"))
    End Sub

End Class
