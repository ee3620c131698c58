' Reads a drawing dimension's nominal value, tolerance class, signed tolerances and limit values
' and returns them as formatted strings. GetDimTolStrings and GetDimTolStrings1 are the entry
' points. They screen the dimension by display type, dimension type and DimFilter, and can read
' the text shown on the drawing. They then call CorrectOldDimClass, GetDimTolerances or
' GetDimAngularTolerances, which share ParseTolerances, and build the strings with FormatValue.
' The helpers also write to the dimension, switching display types and class strings, so a call
' can change the document. AskConvertOldDim and CorrectOldDims are module state that makes the
' conversion prompt appear once and reuses its answer for later dimensions.
Imports SolidEdgeFrameworkSupport_PBU
Imports SolidEdgeFramework_PBU

Public Module SE_Dimensions
    ''' <summary>
    ''' These are the numeric values of the API enum.
    ''' </summary>
    Private Const DDTNominal As DimDispTypeConstants = CType(1, DimDispTypeConstants)
    Private Const DDTBasic As DimDispTypeConstants = CType(5, DimDispTypeConstants)
    Private Const DDTReference As DimDispTypeConstants = CType(6, DimDispTypeConstants)
    Private Const DDTBlank As DimDispTypeConstants = CType(8, DimDispTypeConstants)
    Private Const DDTTolerance As DimDispTypeConstants = CType(2, DimDispTypeConstants)
    Private Const DDTLimits As DimDispTypeConstants = CType(4, DimDispTypeConstants)
    Private Const DDTClassfit As DimDispTypeConstants = CType(3, DimDispTypeConstants)
    Private Const DDTClassPM As DimDispTypeConstants = CType(9, DimDispTypeConstants)
    Private Const DDTHoleShaft As DimDispTypeConstants = CType(10, DimDispTypeConstants)
    Private Const DDTFitWithLimits As DimDispTypeConstants = CType(11, DimDispTypeConstants)
    ''' <summary>
    ''' When True, the next CorrectOldDimClass call that meets an unconverted class-fit dimension
    ''' shows the prompt, keeps the answer in CorrectOldDims and clears this flag. That answer then
    ''' applies to every later dimension until a caller sets this flag True again.
    ''' </summary>
    Public AskConvertOldDim As Boolean
    Private CorrectOldDims As Boolean

    ''' <summary>
    ''' Always passes UseDisplayValue False, so DimValue is built from the computed value with
    ''' DecValue decimals rather than from the drawing text.
    ''' </summary>
    Public Function GetDimTolStrings(ByVal SEDim As Dimension, ByVal DimFilter As Integer, ByVal ConvertMessage As String, ByRef DimValue As String, _
                                     ByRef TolClass As String, ByRef UpperTolerance As String, ByRef LowerTolerance As String, _
                                     ByRef UpperLimit As String, ByRef LowerLimit As String, DecValue As Integer, DecTol As Integer, DecLimit As Integer) As Boolean
        Return GetDimTolStrings1(SEDim, DimFilter, ConvertMessage, DimValue, False, _
                                 TolClass, UpperTolerance, LowerTolerance, UpperLimit, LowerLimit, DecValue, DecTol, DecLimit)
    End Function

    ''' <summary>
    ''' Returns False for an excluded display type, a zero-valued angular or size dimension, or a
    ''' dimension that DimFilter rejects. Otherwise it returns True, even when the tolerances could
    ''' not be read and the "?" placeholders remain.
    ''' </summary>
    Public Function GetDimTolStrings1(ByVal SEDim As Dimension, ByVal DimFilter As Integer, ByVal ConvertMessage As String, ByRef DimValue As String, _
                                      ByVal UseDisplayValue As Boolean, _
                                      ByRef TolClass As String, ByRef UpperTolerance As String, ByRef LowerTolerance As String, _
                                      ByRef UpperLimit As String, ByRef LowerLimit As String, DecValue As Integer, DecTol As Integer, DecLimit As Integer) As Boolean
        Dim SEDimDisplayData As DisplayData = Nothing
        Dim SEStyle As DimStyle = Nothing
        Dim TolLine As String = ""
        Dim TdimDF As Double
        Dim IsAngle As Boolean
        Dim Dummy As Double
        Dim AllowTols As Boolean = True
        Dim TRBX As Double, TRBY As Double, ALN As Double
        Dim UTval As Double, LTval As Double

        GetDimTolStrings1 = False

        ' Outputs are cleared first, so every early False return leaves empty strings behind.
        DimValue = ""
        TolClass = ""
        UpperTolerance = ""
        LowerTolerance = ""
        UpperLimit = ""
        LowerLimit = ""

        IsAngle = False

        'check if dimension is stringdim, angulardim, chamferdim
        AllowTols = True
        ' Nominal, blank, basic, reference and hole/shaft displays are never reported. A limits
        ' display forces the computed value instead of the drawing text.
        Select Case SEDim.DisplayType
            Case DDTNominal, DDTBlank, DDTBasic, DDTReference, DDTHoleShaft
                GetDimTolStrings1 = False
                Exit Function
            ' With a limits display the drawing text holds the limits, so the value is computed
            ' from the model instead.
            Case DDTLimits
                UseDisplayValue = False
        End Select
        'check if dimension is angle dimension or chamferdimension
        Select Case SEDim.DimensionType
            Case 11 ' angular dimension
                IsAngle = True
                ' A zero-valued angular or size dimension still has its display text read below,
                ' but the function then returns False at the AllowTols check.
                AllowTols = (Not SEDim.Value = 0)
            Case 3 ' chamfer dimension
                IsAngle = True
            Case 8 ' sizedimension
                AllowTols = (Not SEDim.Value = 0)
        End Select

        If UseDisplayValue = True Then
            Try
                SEDimDisplayData = SEDim.GetDisplayData()
                Select Case SEDim.DimensionType
                    Case 1, 6, 10
                        ' Most types take text index 0. For the types that test
                        ' AutoSuppressDiameter, index 0 is read when it is set and index 1
                        ' otherwise. Types 2 and 9 always read index 1.
                        SEDimDisplayData.GetTextAtIndex(0, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                    Case 8
                        If Not SEDim.Value = 0 Then
                            SEDimDisplayData.GetTextAtIndex(0, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                        End If
                    Case 3, 7
                        IsAngle = True
                        SEDimDisplayData.GetTextAtIndex(0, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                    Case 11
                        IsAngle = True
                        If Not SEDim.Value = 0 Then
                            SEDimDisplayData.GetTextAtIndex(0, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                        End If
                    Case 4
                        SEStyle = SEDim.Style
                        If SEStyle.AutoSuppressDiameter Then
                            SEDimDisplayData.GetTextAtIndex(0, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                        Else
                            SEDimDisplayData.GetTextAtIndex(1, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                        End If
                    Case 9
                        SEDimDisplayData.GetTextAtIndex(1, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                    Case 5
                        SEStyle = SEDim.Style
                        If SEStyle.AutoSuppressDiameter Then
                            SEDimDisplayData.GetTextAtIndex(0, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                        Else
                            SEDimDisplayData.GetTextAtIndex(1, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                        End If
                    Case 2
                        SEDimDisplayData.GetTextAtIndex(1, DimValue, TRBX, TRBY, ALN, Dummy, Dummy, Dummy, Dummy, Dummy, Dummy)
                End Select
                ToolBase.ReleaseCOM(SEDimDisplayData)
                ToolBase.ReleaseCOM(SEStyle)
            Catch ex As Exception
                ToolBase.ReleaseCOM(SEDimDisplayData)
            End Try
        End If

        If AllowTols = False Then
            Return False
        End If

        ' From here AllowTols means "tolerances were read". The "?" placeholders survive whenever
        ' no reader succeeds.
        AllowTols = False

        UpperTolerance = "?"
        LowerTolerance = "?"
        UpperLimit = "?"
        LowerLimit = "?"

        ' Filter 1 accepts any toleranced dimension, but angles only with a limits or tolerance
        ' display. Filter 2 accepts only non-angle class-fit dimensions, and filter 3 only
        ' non-class ones. Any other value runs no branch, so AllowTols stays False and TdimDF
        ' stays 0.
        Select Case DimFilter
            Case 1
                If IsAngle = True Then
                    If SEDim.DisplayType = DDTLimits Or SEDim.DisplayType = DDTTolerance Then
                        AllowTols = GetDimAngularTolerances(SEDim, TdimDF, UTval, LTval)
                    Else
                        GetDimTolStrings1 = False
                        Exit Function
                    End If
                Else
                    ''try to make an update and convert to classfit
                    If CorrectOldDimClass(SEDim, TdimDF, TolLine, ConvertMessage) = True Then
                        AllowTols = GetDimTolerances(SEDim, TdimDF, TolLine, UTval, LTval)
                    End If
                End If
            Case 2

                If IsAngle = True Then
                    GetDimTolStrings1 = False
                    Exit Function
                ElseIf SEDim.UseStandardLimitAndFitTolerance = True Or SEDim.DisplayType = DDTClassfit Or SEDim.DisplayType = DDTClassPM Then
                    ''try to make an update and convert to classfit
                    If CorrectOldDimClass(SEDim, TdimDF, TolLine, ConvertMessage) = True Then
                        AllowTols = GetDimTolerances(SEDim, TdimDF, TolLine, UTval, LTval)
                    End If
                Else
                    GetDimTolStrings1 = False
                    Exit Function
                End If
            Case 3
                If SEDim.UseStandardLimitAndFitTolerance = True Or SEDim.DisplayType = DDTClassfit Or SEDim.DisplayType = DDTClassPM Then
                    GetDimTolStrings1 = False
                    Exit Function
                End If
                If IsAngle = True Then
                    AllowTols = GetDimAngularTolerances(SEDim, TdimDF, UTval, LTval)
                Else
                    AllowTols = GetDimTolerances(SEDim, TdimDF, TolLine, UTval, LTval)
                End If

        End Select

        ' TdimDF is the value times 1000 for linear dimensions or in degrees for angles. Example:
        ' 0.025 with DecValue 2 gives "25.00".
        If UseDisplayValue = False Then
            If IsAngle Then
                DimValue = FormatValue(TdimDF, DecValue) & "°"
            Else
                DimValue = FormatValue(TdimDF, DecValue)
            End If

        End If

        If AllowTols = True Then

            TolClass = TolLine

            ' Positive values get an explicit "+", zero is padded with two spaces, and negatives
            ' keep the sign from formatting. Example: 0.02 and -0.01 with DecTol 3 give "+0.020"
            ' and "-0.010".
            If UTval > 0 Then
                UpperTolerance = "+" & FormatValue(UTval, DecTol) '+= Upper Tolerance
            ElseIf UTval = 0 Then
                UpperTolerance = "  " & FormatValue(0, DecTol)
            Else
                UpperTolerance = FormatValue(UTval, DecTol)
            End If

            If LTval > 0 Then
                LowerTolerance = "+" & FormatValue(LTval, DecTol) '-= Lower Tolerance
            ElseIf LTval = 0 Then
                LowerTolerance = "  " & FormatValue(0, DecTol)
            Else
                LowerTolerance = FormatValue(LTval, DecTol)
            End If


            ' Both tolerances are added to the nominal value. Example: TdimDF 10, UTval 0.02 and
            ' LTval -0.01 with DecLimit 3 give "10.020" and "9.990".
            If IsAngle Then
                UpperLimit = FormatValue((TdimDF + UTval), DecLimit) & "°"
                LowerLimit = FormatValue((TdimDF + LTval), DecLimit) & "°"
            Else
                UpperLimit = FormatValue((TdimDF + UTval), DecLimit)
                LowerLimit = FormatValue((TdimDF + LTval), DecLimit)
            End If


        Else
            ' Only the class symbol is returned here, and the tolerance and limit strings keep
            ' "?".
            TolClass = TolLine
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a custom format with DecimalPlaces zeros and formats in the current culture. Example:
    ''' 2 gives "{0:0.00}", and 12.3456 becomes "12.35". StringBuilder.Insert throws for a negative
    ''' count, so DecimalPlaces must not be negative.
    ''' </summary>
    Private Function FormatValue(Value As Double, DecimalPlaces As Integer) As String
        Dim DecVal As New System.Text.StringBuilder("")
        DecVal.Insert(0, "0", DecimalPlaces)

        Dim fmt As String = "{0:0." & DecVal.ToString & "}"
        Return String.Format(fmt, Value)
    End Function

    ''' <summary>
    ''' Returns True when parsing failed. A lone "-" counts as 0 for either side.
    ''' </summary>
    Private Function ParseTolerances(ByVal UpperTol As String, ByVal LowerTol As String, ByRef UpperValue As Double, ByRef LowerValue As Double) As Boolean
        Dim MyCultureinfo As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")

        Dim Error1 As Boolean = False
        If UpperTol = "-" Then
            UpperValue = 0
        Else
            Dim Tolstr As String = UpperTol
            Dim Tolvalue As Double
            ' A comma is turned into a dot before an en-US parse, so "0,02" and "0.02" both give
            ' 0.02.
            If Tolstr.Contains(",") Then Tolstr = Tolstr.Replace(",", ".")
            If Double.TryParse(Tolstr, Globalization.NumberStyles.Number, MyCultureinfo, Tolvalue) Then
                UpperValue = Tolvalue
            Else
                UpperValue = 0
                Error1 = True
            End If

        End If

        If LowerTol = "-" Then
            LowerValue = 0
        Else
            Dim Tolstr As String = LowerTol
            Dim Tolvalue As Double
            If Tolstr.Contains(",") Then Tolstr = Tolstr.Replace(",", ".")
            ' Or evaluates both sides, so TryParse always runs. Once the upper string has failed,
            ' this branch is entered regardless, with Tolvalue at 0 if the lower string also
            ' fails, and Error1 stays True.
            If Error1 Or Double.TryParse(Tolstr, Globalization.NumberStyles.Number, MyCultureinfo, Tolvalue) Then
                ' An explicit sign is kept, while an unsigned lower value is negated. Example:
                ' "0.02" gives -0.02, "+0.01" gives 0.01 and "-0.01" gives -0.01.
                If Tolstr.StartsWith("+") Or Tolstr.StartsWith("-") Then
                    LowerValue = Tolvalue
                Else
                    LowerValue = -Tolvalue
                End If

            Else
                LowerValue = 0
                Error1 = True
            End If

        End If

        Return Error1

    End Function

    ''' <summary>
    ''' Returns True with UpperTol and LowerTol as signed offsets when parsing succeeds. On failure
    ''' only TolClass is set, and the two tolerances keep the caller's values.
    ''' </summary>
    Private Function GetDimTolerances(ByVal SEDim As Dimension, _
            ByRef DimValue As Double, ByRef TolClass As String, _
            ByRef UpperTol As Double, ByRef LowerTol As Double) As Boolean

        ' Scaling by 1000 puts the value on the same scale as the limit numbers that are compared
        ' with it below.
        DimValue = SEDim.Value * 1000


        'If UseStandardLimitAndFitTolerance is true and dimension is class, fetch PrimaryUpper and PrimaryLowerStrings from class table


        Dim HoleClass, ShaftClass As String
        Dim retVal As Boolean
        Dim ULTolStrVal As Double
        Dim LLTolStrVal As Double
        Dim ULTolStr, LLTolStr As String

        ' A standard class-fit dimension is cycled through a tolerance display, with both
        ' tolerances set to "10000", then back through a ClassPM display with its class string
        ' reassigned, and finally back to class fit. The tolerances are read only after this
        ' sequence.
        If SEDim.UseStandardLimitAndFitTolerance = True And SEDim.DisplayType = DDTClassfit Then

            HoleClass = SEDim.HoleClassString
            ShaftClass = SEDim.ShaftClassString
            SEDim.UseStandardLimitAndFitTolerance = False
            SEDim.DisplayType = DDTTolerance
            SEDim.PrimaryUpperTolerance = "10000"
            SEDim.PrimaryLowerTolerance = "10000"
            ULTolStr = SEDim.PrimaryUpperTolerance
            LLTolStr = SEDim.PrimaryLowerTolerance
            SEDim.UseStandardLimitAndFitTolerance = True
            SEDim.DisplayType = DDTClassPM
            ' The hole class is restored when present, and the shaft class otherwise.
            If HoleClass IsNot Nothing Then
                SEDim.HoleClassString = HoleClass
            Else
                SEDim.ShaftClassString = ShaftClass
            End If

            SEDim.DisplayType = DDTClassfit
        End If

        ' In VB an empty string also equals Nothing, so both empty and missing tolerances become
        ' "-" and parse as 0.
        ULTolStr = SEDim.PrimaryUpperTolerance
        LLTolStr = SEDim.PrimaryLowerTolerance
        If ULTolStr = Nothing Then
            ULTolStr = "-"
        End If
        If LLTolStr = Nothing Then
            LLTolStr = "-"
        End If
        retVal = ParseTolerances(ULTolStr, LLTolStr, ULTolStrVal, LLTolStrVal)

        If Not retVal Then
            If SEDim.UseStandardLimitAndFitTolerance Or (Not SEDim.UseStandardLimitAndFitTolerance And SEDim.DisplayType = DDTClassPM) Then
                TolClass = SEDim.PrimaryToleranceSymbol
                If SEDim.UseStandardLimitAndFitTolerance And SEDim.DisplayType = DDTClassPM Then
                    ' A parsed upper value above half the nominal is taken as a limit and turned
                    ' into an offset. Example: nominal 20, upper "20.021" and lower "20.000" give
                    ' 0.021 and 0.
                    If ULTolStrVal > DimValue / 2 Then
                        UpperTol = Math.Round(Math.Abs(ULTolStrVal) - DimValue, 5)
                        LowerTol = Math.Round(Math.Abs(LLTolStrVal) - DimValue, 5)
                    Else
                        UpperTol = ULTolStrVal
                        LowerTol = LLTolStrVal
                    End If
                ElseIf SEDim.DisplayType = DDTFitWithLimits Then
                    ' The lower value arrives negated from ParseTolerances. Example: nominal 20,
                    ' upper "20.03" and lower "19.98" give UpperTol 0.03 and LowerTol -round(20 -
                    ' 19.98, 3) = -0.02.
                    UpperTol = Math.Round(ULTolStrVal - DimValue, 3)
                    LowerTol = -Math.Round(DimValue + LLTolStrVal, 3)
                Else
                    UpperTol = ULTolStrVal
                    LowerTol = LLTolStrVal
                End If
            Else
                TolClass = ""
                ' A limits display uses the same half-nominal test. Example: limits "20.05" and
                ' "19.97" on 20 give +0.05 and -0.03, while small values such as "0.05" are kept
                ' as offsets.
                If SEDim.DisplayType = DDTLimits Then
                    If ULTolStrVal > DimValue / 2 Then
                        UpperTol = Math.Round(ULTolStrVal - DimValue, 3)
                        LowerTol = -Math.Round(DimValue + LLTolStrVal, 3)
                    Else
                        UpperTol = ULTolStrVal
                        LowerTol = LLTolStrVal
                    End If
                Else
                    UpperTol = ULTolStrVal
                    LowerTol = LLTolStrVal
                End If
            End If

        Else
            TolClass = SEDim.PrimaryToleranceSymbol
        End If

        Return Not retVal

    End Function

    ''' <summary>
    ''' Same contract as GetDimTolerances, but with the value in degrees and no class handling.
    ''' </summary>
    Private Function GetDimAngularTolerances(ByVal SEDim As Dimension, ByRef DimValue As Double, ByRef UpperTol As Double, ByRef LowerTol As Double) As Boolean


        Dim retVal As Boolean
        Dim ULTolStrVal As Double
        Dim LLTolStrVal As Double
        Dim ULTolStr, LLTolStr As String

        ULTolStr = SEDim.PrimaryUpperTolerance
        LLTolStr = SEDim.PrimaryLowerTolerance
        ' When the style's AngularUnits is 2, everything is zeroed and False is returned, so the
        ' caller leaves the "?" strings.
        If SEDim.Style.AngularUnits = 2 Then
            DimValue = 0
            UpperTol = 0
            LowerTol = 0
            Return False
        Else
            ' Converts radians to degrees. Example: π/4 gives 45.
            DimValue = SEDim.Value * 180 / Math.PI
        End If


        If ULTolStr = Nothing Then
            ULTolStr = "-"
        End If
        If LLTolStr = Nothing Then
            LLTolStr = "-"
        End If
        retVal = ParseTolerances(ULTolStr, LLTolStr, ULTolStrVal, LLTolStrVal)

        If Not retVal Then
            If SEDim.DisplayType = DDTLimits Then
                ' The half-value test is done in degrees. Example: nominal 30 with limits "30.5"
                ' and "29.5" gives +0.5 and -0.5.
                If ULTolStrVal > DimValue / 2 Then
                    UpperTol = Math.Round(ULTolStrVal - DimValue, 3)
                    LowerTol = -Math.Round(DimValue + LLTolStrVal, 3)
                Else
                    UpperTol = ULTolStrVal
                    LowerTol = LLTolStrVal
                End If
            Else
                UpperTol = ULTolStrVal
                LowerTol = LLTolStrVal
            End If
        End If
        Return Not retVal

    End Function

    ''' <summary>
    ''' Returns True when the caller may go on to read tolerances. It offers to give an unconverted
    ''' class-fit dimension, one without the standard limit-and-fit flag, a hole or shaft class
    ''' taken from its tolerance symbol, and writes that class into the document.
    ''' </summary>
    Private Function CorrectOldDimClass(ByVal SEDim As Dimension, ByRef DimValue As Double, ByRef TolClass As String, MyMessage As String) As Boolean


        CorrectOldDimClass = False

        DimValue = SEDim.Value * 1000


        'If UseStandardLimitAndFitTolerance is true and dimension is class, fetch PrimaryUpper and PrimaryLowerStrings from class table


        TolClass = SEDim.PrimaryToleranceSymbol


        If SEDim.UseStandardLimitAndFitTolerance = False Then
            If SEDim.DisplayType = DDTClassfit Then
                If AskConvertOldDim = True Then
                    ' A modal Yes/No box appears only while AskConvertOldDim is True. The stored
                    ' answer decides every later call.
                    CorrectOldDims = (MsgBox(MyMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes)
                    AskConvertOldDim = False
                End If
                If CorrectOldDims = True Then
                    'set UseStandardLimitAndFitTolerance to true
                    If Not SEDim.PrimaryToleranceSymbol = "" Then
                        ' Class strings are assigned only when neither is already set. The display
                        ' is cycled through ClassPM while the class is written and then restored
                        ' to class fit.
                        If SEDim.ShaftClassString Is Nothing And SEDim.HoleClassString Is Nothing Then
                            SEDim.UseStandardLimitAndFitTolerance = True
                            SEDim.DisplayType = DDTClassPM
                            ' An uppercase first letter makes the symbol a hole class, and a
                            ' lowercase one makes it a shaft class. Any other first character
                            ' assigns neither, but the flag and display changes above still
                            ' happen.
                            If Char.IsUpper(TolClass(0)) Then
                                SEDim.HoleClassString = TolClass
                            ElseIf Char.IsLower(TolClass(0)) Then
                                SEDim.ShaftClassString = TolClass
                            End If
                            SEDim.DisplayType = DDTClassfit

                        End If

                        ' True is returned even when a class string already existed and nothing
                        ' was written.
                        CorrectOldDimClass = True
                    End If
                End If
            Else
                ' Dimensions without a class-fit display need no conversion and pass straight
                ' through.
                CorrectOldDimClass = True
            End If
        Else
            CorrectOldDimClass = True
        End If

    End Function
End Module
