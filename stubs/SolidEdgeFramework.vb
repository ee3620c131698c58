' Plain stand-in for the CAD system's interop framework, not the host: a document whose variable
' table and custom properties hold what a caller puts in them. Only what this program calls, and
' what a caller needs to set up a document.
Imports SolidEdgeConstants_PBU
Imports SolidEdgeFrameworkSupport_PBU

Namespace SolidEdgeFramework_PBU
    Public Class Document
        Public ReadOnly Property Variables As Variables
        Public ReadOnly Property Properties As New Properties

        Public Sub New()
            Variables = New Variables(Me)
        End Sub
    End Class

    ''' <summary>
    ''' The variable table: plain variables and the dimensions that a caller adds.
    ''' </summary>
    Public Class Variables
        Private ReadOnly Items As New List(Of Object)
        Public ReadOnly Property Parent As Document

        Friend Sub New(Document As Document)
            Parent = Document
        End Sub

        ''' <summary>
        ''' The items whose name fits the pattern: * stands for any run of characters, ? for one.
        ''' </summary>
        Public Function Query(Criteria As String) As VariableList
            Return New VariableList(Items.FindAll(Function(Item) Item.Name Like Criteria))
        End Function

        Public Function Translate(Name As String) As Object
            Return Items.Find(Function(Item) Item.Name = Name)
        End Function

        Public Function Add(Name As String, Formula As String, UnitType As Integer) As Variable
            Dim NewVariable As New Variable(Me, Name, Double.Parse(Formula, Globalization.CultureInfo.InvariantCulture), UnitType)
            Items.Add(NewVariable)
            Return NewVariable
        End Function

        ''' <summary>
        ''' For a caller setting up a document: puts a dimension of its drawing into the table.
        ''' </summary>
        Public Sub AddDimension(NewDimension As Dimension)
            NewDimension.Parent = Parent
            Items.Add(NewDimension)
        End Sub

        Friend Sub Remove(Item As Object)
            Items.Remove(Item)
        End Sub
    End Class

    ''' <summary>
    ''' The result of a query; Item is 1-based.
    ''' </summary>
    Public Class VariableList
        Private ReadOnly Items As List(Of Object)

        Friend Sub New(Found As List(Of Object))
            Items = Found
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Item(Index As Integer) As Object
            Return Items(Index - 1)
        End Function
    End Class

    Public Class Variable
        Private ReadOnly Owner As Variables
        Private Comment As String = ""
        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As ObjectType = ObjectType.Variable
        Public ReadOnly Property Value As Double
        Public ReadOnly Property UnitsType As Integer
        Public Property Expose As Integer
        Public Property ExposeName As String = ""

        Friend Sub New(Owner As Variables, Name As String, Value As Double, UnitsType As Integer)
            Me.Owner = Owner
            Me.Name = Name
            Me.Value = Value
            Me.UnitsType = UnitsType
        End Sub

        Public Function GetComment() As String
            Return Comment
        End Function

        Public Sub SetComment(Text As String)
            Comment = Text
        End Sub

        Public Sub Delete()
            Owner.Remove(Me)
        End Sub
    End Class

    ''' <summary>
    ''' The document's property sets, of which only "Custom" is held; another name throws.
    ''' </summary>
    Public Class Properties
        Private ReadOnly Sets As New Dictionary(Of String, PropertySet) From {{"Custom", New PropertySet}}

        Public Function Item(Name As String) As PropertySet
            Return Sets(Name)
        End Function
    End Class

    ''' <summary>
    ''' Item throws for a name that the set does not hold.
    ''' </summary>
    Public Class PropertySet
        Private ReadOnly Items As New Dictionary(Of String, [Property])

        Public Function Item(Name As String) As [Property]
            Return Items(Name)
        End Function

        Public Function Add(Name As String, Value As Object) As [Property]
            Items(Name) = New [Property](Me, Name, Value)
            Return Items(Name)
        End Function

        Friend Sub Remove(Name As String)
            Items.Remove(Name)
        End Sub
    End Class

    Public Class [Property]
        Private ReadOnly Owner As PropertySet
        Public ReadOnly Property Name As String
        Public Property Value As Object

        Friend Sub New(Owner As PropertySet, Name As String, Value As Object)
            Me.Owner = Owner
            Me.Name = Name
            Me.Value = Value
        End Sub

        Public Sub Delete()
            Owner.Remove(Name)
        End Sub
    End Class
End Namespace
