Imports SolidEdgeFramework_PBU
Imports SolidEdgeFrameworkSupport_PBU

''' <summary>
''' The variable-table jobs of SEVariablesFunctions, on a stand-in document with the variables
''' Length1 (10), Length2 (20) and Mass (0), and the dimension Bore (0.025).
''' </summary>
Public Class SEVariablesFunctionsTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every Fact starts from the document that the
    ''' constructor fills.
    ''' </summary>
    Private ReadOnly Doc As New Document
    Private ReadOnly Bore As New Dimension With {.Name = "Bore", .Value = 0.025}

    Public Sub New()
        Doc.Variables.Add("Length1", "10", 1)
        Doc.Variables.Add("Length2", "20", 1)
        Doc.Variables.Add("Mass", "0", 1)
        Doc.Variables.AddDimension(Bore)
        ' This property shares its name with the expose name used below, so the tests can see when
        ' exposing deletes it.
        Doc.Properties.Item("Custom").Add("Published", "old")
    End Sub

    <Fact>
    Public Sub bTestVariableExists_TrueForExactlyOneMatch()
        Assert.True(bTestVariableExists(Doc, "Length1"))
        ' The ? in Bo?e matches one character, so the dimension Bore counts too; Length* matches
        ' two items and gives False.
        Assert.True(bTestVariableExists(Doc, "Bo?e"))
        Assert.False(bTestVariableExists(Doc, "Width"))
        Assert.False(bTestVariableExists(Doc, "Length*"))
        ' An object with no Variables member gives False instead of throwing.
        Assert.False(bTestVariableExists(New Object, "Length1"))
    End Sub

    <Fact>
    Public Sub TestVariableTypeAndReturnValue_GivesTheTypeAndValue()
        Dim Value As Double
        ' The return codes are 2 for a dimension, 1 for a plain variable, 0 for no match or
        ' several matches, and -1 when the document cannot be read.
        Assert.Equal(2, TestVariableTypeAndReturnValue(Doc, "Bore", Value))
        Assert.Equal(0.025, Value)
        Assert.Equal(1, TestVariableTypeAndReturnValue(Doc, "Length2", Value))
        Assert.Equal(20.0, Value)
        Assert.Equal(0, TestVariableTypeAndReturnValue(Doc, "Width", Value))
        Assert.Equal(0, TestVariableTypeAndReturnValue(Doc, "Length*", Value))
        Assert.Equal(-1, TestVariableTypeAndReturnValue(New Object, "Length1", Value))
    End Sub

    <Fact>
    Public Sub DeleteVariable_RemovesAPlainVariableOnly()
        DeleteVariable(Doc, "Length1")
        DeleteVariable(Doc, "Bore")
        Assert.False(bTestVariableExists(Doc, "Length1"))
        Assert.True(bTestVariableExists(Doc, "Bore"))
    End Sub

    <Fact>
    Public Sub CreateVariable_CreatesOnlyWhenAskedAndFindsAnExistingOne()
        Assert.Null(CreateVariable(Doc, "Width", 3, "", "", False))
        Assert.False(bTestVariableExists(Doc, "Width"))

        Dim Width As Variable = CreateVariable(Doc, "Width", 3, "", "a comment", True)
        ' Converting every field to String lets one Equal compare a name, a Double and an Integer;
        ' the new variable's value is 0.
        Assert.Equal({"Width", "0", "3", "a comment"}, New String() {Width.Name, Width.Value, Width.UnitsType, Width.GetComment()})
        ' An existing variable comes back as the same object, even with creation off.
        Assert.Same(Doc.Variables.Translate("Length2"), CreateVariable(Doc, "Length2", 1, "", "", False))
    End Sub

    <Fact>
    Public Sub CreateVariable_ExposesAfterClearingACustomPropertyOfThatName()
        ' Exposing Mass as Published first deletes the old custom property Published.
        Dim Mass As Variable = CreateVariable(Doc, "Mass", 1, "Published", "", False)
        Assert.Equal({"1", "Published"}, New String() {Mass.Expose, Mass.ExposeName})
        Assert.False(TestDocCustomPropertyExists(Doc, "Published"))

        ' A property added after that survives a second call with the same expose name.
        Doc.Properties.Item("Custom").Add("Published", "new")
        CreateVariable(Doc, "Mass", 1, "Published", "", False)
        Assert.True(TestDocCustomPropertyExists(Doc, "Published"))

        ' An empty expose name withdraws the exposure, setting Expose to 0 and clearing
        ' ExposeName.
        CreateVariable(Doc, "Mass", 1, "", "", False)
        Assert.Equal({"0", ""}, New String() {Mass.Expose, Mass.ExposeName})
    End Sub

    <Fact>
    Public Sub CreateVariable_ExposesADimensionAndReturnsNothing()
        ' A dimension is exposed like a variable, but the call returns Nothing even with creation
        ' on.
        Assert.Null(CreateVariable(Doc, "Bore", 1, "Published", "", True))
        Assert.Equal({"1", "Published"}, New String() {Bore.Expose, Bore.ExposeName})
        Assert.False(TestDocCustomPropertyExists(Doc, "Published"))

        Assert.Null(CreateVariable(Doc, "Bore", 1, "", "", True))
        Assert.Equal({"0", ""}, New String() {Bore.Expose, Bore.ExposeName})
    End Sub

    <Fact>
    Public Sub CreateVariable_BangDeletesAPlainVariableOnly()
        ' The ! prefix deletes only a plain variable and returns Nothing; the dimension Bore
        ' stays.
        Assert.Null(CreateVariable(Doc, "!Mass", 1, "", "", False))
        Assert.Null(CreateVariable(Doc, "!Bore", 1, "", "", False))
        Assert.False(bTestVariableExists(Doc, "Mass"))
        Assert.True(bTestVariableExists(Doc, "Bore"))
    End Sub
End Class
