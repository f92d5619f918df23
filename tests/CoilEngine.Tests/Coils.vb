''' <summary>
''' The coils the tests start from, set up as a calling program sets them.
''' </summary>
Module Coils

    ''' <summary>The folder holding the stand-in PRINOVIO_Coil.dll and HDPsyTechDLL.dll.</summary>
    Public ReadOnly DataPath As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>24 × 60 in, 4 rows, 12 FPI, 1/2 in tube, 4000 cfm at 80/67 °F, 45 °F water at 40 GPM.</summary>
    Public Function NewCWCoil() As PRINOVIO_CWCoil
        Dim coil As New PRINOVIO_CWCoil With {
            .CoilType = "CW", .FinH = 24, .FinL = 60, .NumRows = 4, .FPI = 12, .TubeDiam = "1/2",
            .TubeWallThick = 0.016, .FinThickness = 0.0075, .FinMaterial = "AL", .FinType = "STANDARD",
            .CFM = 4000, .BP = 29.921, .EDB = 80, .EWB = 67, .EWT = 45, .GPM = 40, .CoilQty = 1,
            .CircuitRatio = 1, .GlycolType = "WATER", .GlycolPerc = 0, .Hand = "RIGHT", .Manufacturer = "X",
            .ConnectSizingMethod = "Automatic"}
        Return coil
    End Function

    ''' <summary>24 × 48 in, 4 rows, 12 FPI, 1/2 in tube, 1600 cfm at 80/67 °F, R-410A at 45/105 °F, 10 °F superheat.</summary>
    Public Function NewDXCoil() As PRINOVIO_DXCoilBuzz
        Dim coil As New PRINOVIO_DXCoilBuzz With {
            .CoilType = "DX", .FinH = 24, .FinL = 48, .NumRows = 4, .FPI = 12, .TubeDiam = "1/2",
            .TubeWallThick = 0.018, .FinThickness = 0.0075, .FinMaterial = "AL", .FinType = "STANDARD",
            .CFM = 1600, .BP = 29.921, .EDB = 80, .EWB = 67, .CoilQty = 1, .RefrigType = "R-410A",
            .SuctionTemp = 45, .LiquidTemp = 105, .SuperHeat = 10, .Hand = "RIGHT", .Manufacturer = "X",
            .TubeSurface = "SMOOTH"}
        coil.intDXCalcCount = 1
        Return coil
    End Function

    ''' <summary>A DX coil rated through the stand-in coil engine.</summary>
    Public Function RatedDXCoil(Optional ByVal setUp As Action(Of PRINOVIO_DXCoilBuzz) = Nothing) As PRINOVIO_DXCoilBuzz
        Dim coil As PRINOVIO_DXCoilBuzz = NewDXCoil()
        If setUp IsNot Nothing Then setUp(coil)
        coil.Rating(DataPath)
        Return coil
    End Function

End Module
