' Plain stand-in for the CAD system's interop framework support, not the host: a drawing dimension
' holding what a caller sets, as an item of the variable table and with its drawing members. Only
' what this program calls, and what a caller needs to set up a dimension.
Imports SolidEdgeConstants_PBU

Namespace SolidEdgeFrameworkSupport_PBU
    Public Enum DimDispTypeConstants
        Nominal = 1
        Tolerance = 2
        ClassFit = 3
        Limits = 4
        Basic = 5
        Reference = 6
        Blank = 8
        ClassPlusMinus = 9
        HoleShaft = 10
        FitWithLimits = 11
    End Enum

    Public Class Dimension
        Private UpperTolerance, LowerTolerance As String
        Public Property Name As String
        Public ReadOnly Property Type As ObjectType = ObjectType.Dimension
        ''' <summary>
        ''' Metres, or radians for an angle.
        ''' </summary>
        Public Property Value As Double
        Public Property Expose As Integer
        Public Property ExposeName As String = ""
        Public Property Parent As Object
        Public Property DisplayType As DimDispTypeConstants
        Public Property DimensionType As Integer
        Public Property Style As New DimStyle
        ''' <summary>
        ''' The texts that the drawing shows for this dimension, by index.
        ''' </summary>
        Public Property DisplayTexts As String() = {}
        Public Property UseStandardLimitAndFitTolerance As Boolean
        Public Property PrimaryToleranceSymbol As String
        Public Property HoleClassString As String
        Public Property ShaftClassString As String
        ''' <summary>
        ''' The fit table for this dimension's size, as the caller sets it: a class such as "H7" gives
        ''' its upper and lower deviations.
        ''' </summary>
        Public ReadOnly Property FitTable As New Dictionary(Of String, String())

        ''' <summary>
        ''' On the standard table, the deviations of the hole class, else of the shaft class;
        ''' otherwise the value last written.
        ''' </summary>
        Public Property PrimaryUpperTolerance As String
            Get
                Return If(UseStandardLimitAndFitTolerance, FitDeviation(0), UpperTolerance)
            End Get
            Set(Value As String)
                UpperTolerance = Value
            End Set
        End Property

        Public Property PrimaryLowerTolerance As String
            Get
                Return If(UseStandardLimitAndFitTolerance, FitDeviation(1), LowerTolerance)
            End Get
            Set(Value As String)
                LowerTolerance = Value
            End Set
        End Property

        Private Function FitDeviation(Index As Integer) As String
            Dim Deviations As String() = Nothing
            FitTable.TryGetValue(If(HoleClassString, If(ShaftClassString, "")), Deviations)
            Return Deviations?(Index)
        End Function

        Public Function GetDisplayData() As DisplayData
            Return New DisplayData(DisplayTexts)
        End Function
    End Class

    Public Class DimStyle
        Public Property AutoSuppressDiameter As Boolean
        Public Property AngularUnits As Integer
    End Class

    Public Class DisplayData
        Private ReadOnly Texts As String()

        Friend Sub New(Texts As String())
            Me.Texts = Texts
        End Sub

        ''' <summary>
        ''' Gives the text at Index; the stand-in lays nothing out, so the nine positions are zero.
        ''' </summary>
        Public Sub GetTextAtIndex(Index As Integer, ByRef Text As String, ByRef X As Double, ByRef Y As Double, ByRef Alignment As Double,
                                  ByRef Value4 As Double, ByRef Value5 As Double, ByRef Value6 As Double, ByRef Value7 As Double, ByRef Value8 As Double, ByRef Value9 As Double)
            Text = Texts(Index)
            X = 0 : Y = 0 : Alignment = 0 : Value4 = 0 : Value5 = 0 : Value6 = 0 : Value7 = 0 : Value8 = 0 : Value9 = 0
        End Sub
    End Class
End Namespace
