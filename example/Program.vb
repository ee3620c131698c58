Imports SolidEdgeFramework_PBU
Imports SolidEdgeFrameworkSupport_PBU

''' <summary>
''' Does the host's part: builds a stand-in document with variables and drawing dimensions, calls
''' each job of the two parts and prints what it gives.
''' </summary>
Module Program
    Sub Main()
        ' The table ends up with Length (120), Length2 (80) and the dimension Bore, a 0.025 m bore
        ' toleranced +0.021/-0.02 whose drawing shows "25"; the custom property Mass lets the
        ' CreateVariable call below show what exposing does to a property of the same name.
        Dim Doc As New Document
        Dim Value As Double
        Doc.Variables.Add("Length", "120", 1)
        Doc.Variables.Add("Length2", "80", 1)
        Doc.Properties.Item("Custom").Add("Mass", "1 kg")
        Dim Bore As New Dimension With {.Name = "Bore", .Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.Tolerance,
                                        .PrimaryUpperTolerance = "+0.021", .PrimaryLowerTolerance = "-0.02", .DisplayTexts = {"25"}}
        Doc.Variables.AddDimension(Bore)

        ' Length* fits both Length and Length2 under the Like pattern, and the tests expect False
        ' when more than one item matches.
        Console.WriteLine("bTestVariableExists Length: " & bTestVariableExists(Doc, "Length"))
        Console.WriteLine("bTestVariableExists Length*: " & bTestVariableExists(Doc, "Length*"))
        ' The tests expect 2 and the raw 0.025 for the dimension Bore, then 1 and 120 for the
        ' plain variable Length.
        Console.WriteLine("TestVariableTypeAndReturnValue Bore: " & TestVariableTypeAndReturnValue(Doc, "Bore", Value) & ", value " & Value)
        Console.WriteLine("TestVariableTypeAndReturnValue Length: " & TestVariableTypeAndReturnValue(Doc, "Length", Value) & ", value " & Value)

        ' The arguments are name, unit type, expose name, comment and whether to create; Mass is
        ' created with value 0 and exposed as Mass, and the tests expect the custom property of
        ' that name to be gone afterwards.
        Dim Mass As Variable = CreateVariable(Doc, "Mass", 1, "Mass", "published", True)
        Console.WriteLine("CreateVariable Mass: value " & Mass.Value & ", exposed as " & Mass.ExposeName & ", comment " & Mass.GetComment() &
                          ", custom property left: " & TestDocCustomPropertyExists(Doc, "Mass"))
        ' A dimension is exposed, here as BoreSize, but the call returns Nothing, so this prints
        ' True.
        Console.WriteLine("CreateVariable Bore: " & (CreateVariable(Doc, "Bore", 1, "BoreSize", "", False) Is Nothing) & ", exposed as " & Bore.ExposeName)
        ' The leading ! deletes the plain variable Length2; the DeleteVariable on Bore leaves it
        ' because it is a dimension, so the next line prints False, False, True.
        CreateVariable(Doc, "!Length2", 1, "", "", False)
        DeleteVariable(Doc, "Length")
        DeleteVariable(Doc, "Bore")
        Console.WriteLine("after deleting: Length2 " & bTestVariableExists(Doc, "Length2") & ", Length " & bTestVariableExists(Doc, "Length") &
                          ", Bore " & bTestVariableExists(Doc, "Bore"))

        ' With UseDisplayValue True the nominal comes from the drawing's text instead of being
        ' formatted from Value.
        ShowDimension("Bore", Bore, False)
        ShowDimension("Bore as drawn", Bore, True)
        ShowDimension("Angle", New Dimension With {.Value = Math.PI / 4, .DimensionType = 11, .DisplayType = DimDispTypeConstants.Tolerance,
                                                   .PrimaryUpperTolerance = "+0.5", .PrimaryLowerTolerance = "-0.5"}, False)
        ShowDimension("Limits", New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.Limits,
                                                    .PrimaryUpperTolerance = "25.021", .PrimaryLowerTolerance = "24.98"}, False)
        ' On the standard fit table, the tolerance properties read FitTable under HoleClassString,
        ' which gives +0.021 and 0 for H7.
        Dim Fit As New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.ClassFit,
                                       .UseStandardLimitAndFitTolerance = True, .HoleClassString = "H7", .PrimaryToleranceSymbol = "H7"}
        Fit.FitTable("H7") = {"+0.021", "0"}
        ShowDimension("Class fit", Fit, False)

        Dim OldFit As New Dimension With {.Value = 0.025, .DimensionType = 1, .DisplayType = DimDispTypeConstants.ClassFit, .PrimaryToleranceSymbol = "g6"}
        OldFit.FitTable("g6") = {"-0.007", "-0.02"}
        ' With AskConvertOldDim set, reading a class fit that is not on the standard table opens a
        ' message box showing ConvertMessage, which here waits for the user.
        SE_Dimensions.AskConvertOldDim = True
        ShowDimension("Old class fit", OldFit, False, "Convert old class-fit dimensions to the standard fit table?")
    End Sub

    Private Sub ShowDimension(Title As String, SEDim As Dimension, UseDisplayValue As Boolean, Optional ConvertMessage As String = "")
        Dim DimValue = "", TolClass = "", UpperTolerance = "", LowerTolerance = "", UpperLimit = "", LowerLimit = ""
        Dim Found As Boolean = GetDimTolStrings1(SEDim, 1, ConvertMessage, DimValue, UseDisplayValue, TolClass, UpperTolerance, LowerTolerance,
                                                 UpperLimit, LowerLimit, 3, 3, 3)
        Console.WriteLine(Title & ": " & Found & ", nominal " & DimValue & ", class " & TolClass & ", deviations " & UpperTolerance & " / " &
                          LowerTolerance & ", limits " & UpperLimit & " / " & LowerLimit)
    End Sub
End Module
