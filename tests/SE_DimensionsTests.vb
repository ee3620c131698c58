Imports SolidEdgeFrameworkSupport_PBU

''' <summary>
''' The jobs of SE_Dimensions. One class, so that its tests, which share the module's prompt state,
''' run one after the other.
''' </summary>
Public Class SE_DimensionsTests
    Public Sub New()
        ' Fixing the culture keeps the decimal separator a "." in the expected strings.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' The value 0.025 m reads as 25.000, so linear values come out in millimetres.
    ''' </summary>
    Private Shared Function Linear(DisplayType As DimDispTypeConstants, Upper As String, Lower As String) As Dimension
        Return New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DisplayType, .PrimaryUpperTolerance = Upper, .PrimaryLowerTolerance = Lower}
    End Function

    ''' <summary>
    ''' Joins Found and the six outputs with "|" so that one Equal checks them all; Decimals feeds
    ''' all three decimal counts.
    ''' </summary>
    Private Shared Function Read(SEDim As Dimension, Optional DimFilter As Integer = 1, Optional Decimals As Integer = 3) As String
        Dim DimValue = "", TolClass = "", Upper = "", Lower = "", UpperLimit = "", LowerLimit = ""
        Dim Found = GetDimTolStrings(SEDim, DimFilter, "Convert old class-fit dimensions?", DimValue, TolClass, Upper, Lower, UpperLimit, LowerLimit, Decimals, Decimals, Decimals)
        Return String.Join("|", Found, DimValue, TolClass, Upper, Lower, UpperLimit, LowerLimit)
    End Function

    <Fact>
    Public Sub GetDimTolStrings_ReadsALinearTolerance()
        ' Limits are nominal plus deviation: 25 + 0.021 = 25.021 and 25 - 0.020 = 24.980.
        Assert.Equal("True|25.000||+0.021|-0.020|25.021|24.980", Read(Linear(DimDispTypeConstants.Tolerance, "+0.021", "-0.02")))
    End Sub

    <Fact>
    Public Sub GetDimTolStrings_ReadsAnglesLimitsAndTheFitTable()
        Dim Angle As New Dimension With {.Value = Math.PI / 4, .DimensionType = 11, .DisplayType = DimDispTypeConstants.Tolerance, .PrimaryUpperTolerance = "+0.5", .PrimaryLowerTolerance = "-0.25"}
        ' π/4 rad reads as 45.000°, and each limit carries the degree sign: 45 + 0.5 = 45.500° and
        ' 45 - 0.25 = 44.750°.
        Assert.Equal("True|45.000°||+0.500|-0.250|45.500°|44.750°", Read(Angle))
        ' With Limits display the tolerance fields hold limits, and the deviations come out as
        ' their difference from the nominal, 25.021 - 25 = +0.021.
        Assert.Equal("True|25.000||+0.021|-0.020|25.021|24.980", Read(Linear(DimDispTypeConstants.Limits, "25.021", "24.98")))

        Dim Fit As New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.ClassFit, .UseStandardLimitAndFitTolerance = True,
                                       .HoleClassString = "H7", .PrimaryToleranceSymbol = "H7"}
        Fit.FitTable("H7") = {"+0.021", "0"}
        ' A zero deviation prints with two spaces where the sign goes, as "  0.000", and the class
        ' comes from the hole class.
        Assert.Equal("True|25.000|H7|+0.021|  0.000|25.021|25.000", Read(Fit))
        Assert.Equal("H7", Fit.HoleClassString)
        Assert.True(Fit.UseStandardLimitAndFitTolerance)
    End Sub

    <Fact>
    Public Sub GetDimTolStrings_FiltersByKindAndDisplayType()
        ' Only a shaft class is set, so the fit table is read under g6.
        Dim Fit As New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.ClassFit, .UseStandardLimitAndFitTolerance = True, .ShaftClassString = "g6"}
        Fit.FitTable("g6") = {"-0.007", "-0.02"}
        Dim Angle As New Dimension With {.Value = 1, .DimensionType = 11, .DisplayType = DimDispTypeConstants.ClassPlusMinus}

        ' Filter 2 drops the plain tolerance but keeps the class fit, filter 3 does the reverse,
        ' and an angle shown as ClassPlusMinus is dropped by both 1 and 2; a dropped dimension
        ' gives False with "?" in all four tolerance outputs.
        Assert.Equal("False|||?|?|?|?", Read(Linear(DimDispTypeConstants.Tolerance, "+0.1", "-0.1"), 2))
        Assert.Equal("False|||?|?|?|?", Read(Fit, 3))
        Assert.Equal("True|25.000||-0.007|-0.020|24.993|24.980", Read(Fit, 2))
        Assert.Equal("False|||?|?|?|?", Read(Angle, 1))
        Assert.Equal("False|||?|?|?|?", Read(Angle, 2))
        ' Display types that show no tolerance give False with every output left empty, not "?".
        For Each Shown In {DimDispTypeConstants.Nominal, DimDispTypeConstants.Basic, DimDispTypeConstants.Reference, DimDispTypeConstants.Blank, DimDispTypeConstants.HoleShaft}
            Assert.Equal("False||||||", Read(Linear(Shown, "+0.1", "-0.1")))
        Next
    End Sub

    <Fact>
    Public Sub GetDimTolStrings_ParsesTolerancesAndDecimals()
        ' A comma works as the decimal separator, and a lone "-" counts as zero.
        Assert.Equal("True|25.000||+0.100|  0.000|25.100|25.000", Read(Linear(DimDispTypeConstants.Tolerance, "0,1", "-")))
        ' A missing upper tolerance counts as zero, and an unsigned lower one counts as a minus,
        ' so 25 - 0.02 = 24.98 at two decimals.
        Assert.Equal("True|25.00||  0.00|-0.02|25.00|24.98", Read(Linear(DimDispTypeConstants.Tolerance, Nothing, "0.02"), 3, 2))
        Assert.Equal("True|25.00||+0.01|+0.01|25.01|25.01", Read(Linear(DimDispTypeConstants.Tolerance, "+0.01", "+0.01"), 3, 2))
        Assert.Equal("True|25||+1|-1|26|24", Read(Linear(DimDispTypeConstants.Tolerance, "+1", "-1"), 1, 0))
        ' An unreadable tolerance still gives True and the nominal, but "?" for all four outputs.
        Assert.Equal("True|25.000||?|?|?|?", Read(Linear(DimDispTypeConstants.Tolerance, "abc", "-0.1")))
    End Sub

    <Fact>
    Public Sub GetDimTolStrings1_TakesTheDrawingTextOfTheDimensionType()
        Dim Diameter As New Dimension With {.Value = 0.025, .DimensionType = 4, .DisplayType = DimDispTypeConstants.Tolerance, .DisplayTexts = {"25", "Ø25"},
                                            .PrimaryUpperTolerance = "+0.1", .PrimaryLowerTolerance = "-0.1"}
        ' For DimensionType 4 the drawn text "Ø25" is taken, the plain "25" once
        ' AutoSuppressDiameter is set, and with Limits display the nominal is formatted from Value
        ' instead.
        Assert.Equal("Ø25", ReadDrawn(Diameter))
        Diameter.Style.AutoSuppressDiameter = True
        Assert.Equal("25", ReadDrawn(Diameter))
        Diameter.DisplayType = DimDispTypeConstants.Limits
        Assert.Equal("25.000", ReadDrawn(Diameter))
    End Sub

    Private Shared Function ReadDrawn(SEDim As Dimension) As String
        Dim DimValue = "", TolClass = "", Upper = "", Lower = "", UpperLimit = "", LowerLimit = ""
        GetDimTolStrings1(SEDim, 1, "", DimValue, True, TolClass, Upper, Lower, UpperLimit, LowerLimit, 3, 3, 3)
        Return DimValue
    End Function

    ''' <summary>
    ''' Answers each message box that opens while Job runs, through a WinForms timer on this
    ''' thread, and returns how many boxes were answered.
    ''' </summary>
    Private Shared Function AnswerPrompts(Answer As DialogResult, Job As Action) As Integer
        ' The Forms timer ticks on this thread only while it pumps messages, as a modal message
        ' box does, and setting DialogResult on the modal form closes it; the set counts each box
        ' once, however many ticks see it.
        Dim Answered As New HashSet(Of Form)
        Using Clock As New Timer With {.Interval = 200}
            AddHandler Clock.Tick, Sub()
                                       For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           Box.DialogResult = Answer
                                           Answered.Add(Box)
                                       Next
                                   End Sub
            Clock.Start()
            Job()
        End Using
        Return Answered.Count
    End Function

    ''' <summary>
    ''' An old-style class fit is off the standard table and carries its own ±0.5, so after
    ''' conversion the table's +0.021 and 0 must replace those values.
    ''' </summary>
    Private Shared Function OldFit(Symbol As String) As Dimension
        Dim Old As New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.ClassFit, .PrimaryToleranceSymbol = Symbol,
                                       .PrimaryUpperTolerance = "+0.5", .PrimaryLowerTolerance = "-0.5"}
        Old.FitTable(Symbol) = {"+0.021", "0"}
        Return Old
    End Function

    <Fact>
    Public Sub OldClassFit_ConvertsAfterAskingOnce()
        Dim Hole = OldFit("H7"), Shaft = OldFit("g6")
        Dim Results As New List(Of String)
        SE_Dimensions.AskConvertOldDim = True
        ' There is one prompt for two dimensions, so the Yes given once applies to the second as
        ' well.
        Assert.Equal(1, AnswerPrompts(DialogResult.Yes, Sub()
                                                            Results.Add(Read(Hole))
                                                            Results.Add(Read(Shaft))
                                                        End Sub))
        Assert.Equal({"True|25.000|H7|+0.021|  0.000|25.021|25.000", "True|25.000|g6|+0.021|  0.000|25.021|25.000"}, Results)
        ' The upper-case H7 becomes a hole class and the lower-case g6 a shaft class.
        Assert.Equal({"H7", Nothing, Nothing, "g6"}, {Hole.HoleClassString, Hole.ShaftClassString, Shaft.HoleClassString, Shaft.ShaftClassString})
        Assert.True(Hole.UseStandardLimitAndFitTolerance And Shaft.UseStandardLimitAndFitTolerance)
    End Sub

    <Fact>
    Public Sub OldClassFit_NoLeavesItUnread()
        Dim Hole = OldFit("H7")
        Dim Result As String = ""
        SE_Dimensions.AskConvertOldDim = True
        ' After No the dimension is still found with its nominal, but its tolerances read "?" and
        ' it stays off the standard table.
        Assert.Equal(1, AnswerPrompts(DialogResult.No, Sub() Result = Read(Hole)))
        Assert.Equal("True|25.000|H7|?|?|?|?", Result)
        Assert.False(Hole.UseStandardLimitAndFitTolerance)
    End Sub
End Class
