''' <summary>
''' Plays the calling program: puts the stand-in coil engine and psychrometric library into a data
''' folder, selects and rates a DX coil and splits its circuits, then selects and rates a chilled
''' water coil, printing the results, notices and AHRI messages.
''' </summary>
Module Program

    Sub Main()
        ' The engine and psychrometric DLLs are copied into a data folder beside the executable,
        ' and that folder's path is passed to each Selection and Rating call. CreateDirectory does
        ' nothing when the folder already exists, and the True argument lets a rerun overwrite
        ' earlier copies.
        Dim dataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        Directory.CreateDirectory(dataPath)
        For Each dll As String In {"PRINOVIO_Coil.dll", "HDPsyTechDLL.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll), Path.Combine(dataPath, dll), True)
        Next

        Dim dx As New PRINOVIO_DXCoilBuzz With {
            .CoilType = "DX", .FinH = 24, .FinL = 48, .TubeDiam = "1/2", .TubeWallThick = 0.018, .FinThickness = 0.0075,
            .FinMaterial = "AL", .FinType = "STANDARD", .TubeSurface = "SMOOTH", .Hand = "RIGHT", .Manufacturer = "EXAMPLE",
            .CFM = 1600, .BP = 29.921, .EDB = 80, .EWB = 67, .CoilQty = 1, .RefrigType = "R-410A",
            .SuctionTemp = 45, .LiquidTemp = 105, .SuperHeat = 10, .DesiredQt = 50000}
        dx.intDXCalcCount = 1
        dx.Selection(dataPath)
        Console.WriteLine("DX selection: {0} rows, {1} FPI {2}", dx.NumRows, dx.FPI, dx.SelectionNotice)

        dx.intDXCalcCount = 1
        dx.Rating(dataPath)
        Console.WriteLine("DX rating {0}: QT {1:0} Btu/h, QS {2:0}, LDB {3:0.0} °F, LWB {4:0.0} °F, refrigerant PD {5:0.00} psi, air PD {6:0.000} in., {7} circuits, spacing {8}",
                          dx.ModelNumber, dx.OutQT, dx.OutQS, dx.OutLDB, dx.OutLWB, dx.OutFluidPD, dx.OutAPD, dx.NumberOfCircuits, dx.TubeSpacing)
        Console.WriteLine("DX own engine: LDB {0:0.0} °F, LWB {1:0.0} °F, QT {2:0} Btu/h, air PD {3:0.000} in.", dx.GetLDB(), dx.GetLWB(), dx.GetQT(), dx.GetAirPD())
        dx.ConnectSize = 2
        dx.CircuitingType = "Intertwine Split (50/50)"
        dx.SuctionSize = "1 3/8"
        dx.DXCircuitSplits()
        Dim table As Single(,) = dx.CircuitTable
        ' VB names ignore case, so inside this loop the Integer path hides the IO.Path class. Rows
        ' 1 to 4 of the table are read, and a row with no circuits in column 1 is not printed.
        For path As Integer = 1 To 4
            If table(path, 1) > 0 Then Console.WriteLine("  distributor {0}: {1} circuits, {2}%, {3:0.00} tons", path, table(path, 1), dx.DXCircuitPercent(path), table(path, 3))
        Next
        Console.WriteLine("DX AHRI: {0} - {1} {2}", dx.GetARICert(), dx.GetARICertMessage(), dx.GetARIErrorMessage())

        ' BP is in inches of mercury, so 29.921 becomes 14.696 psia. GlycolType "WATER" is neither
        ' PROPYLENE nor ETHYLENE, so the tube-wall icing check adds no error.
        Dim cw As New PRINOVIO_CWCoil With {
            .CoilType = "CW", .FinH = 24, .FinL = 60, .TubeDiam = "1/2", .TubeWallThick = 0.016, .FinThickness = 0.0075,
            .FinMaterial = "AL", .FinType = "STANDARD", .Hand = "RIGHT", .Manufacturer = "EXAMPLE", .ConnectSizingMethod = "Automatic",
            .CFM = 4000, .BP = 29.921, .EDB = 80, .EWB = 67, .EWT = 45, .GPM = 40, .CoilQty = 1, .GlycolType = "WATER",
            .DesiredQs = 90000, .DesiredLDB = 58}
        cw.Selection(dataPath)
        Console.WriteLine("CW selection: {0} rows, {1} FPI {2}", cw.NumRows, cw.FPI, cw.SelectionNotice)
        PrintCW(cw)

        ' Both setters mark bolChangedFlag. While the flag stays set, the first CW getter reruns
        ' SetSCFM and GetCapacity for 6 rows at 10 FPI, and that run clears the flag.
        cw.NumRows = 6
        cw.FPI = 10
        cw.Rating(dataPath)
        PrintCW(cw)
    End Sub

    Private Sub PrintCW(ByVal cw As PRINOVIO_CWCoil)
        Console.WriteLine("CW rating {0}: QT {1:0} Btu/h, QS {2:0}, LDB {3:0.0} °F, LWB {4:0.0} °F, LWT {5:0.0} °F at {6:0.0} GPM, fluid PD {7:0.00} ft, air PD {8:0.000} in., {9} supply",
                          cw.ModelNumber, cw.OutQT, cw.OutQS, cw.OutLDB, cw.OutLWB, cw.OutLWT, cw.OutGPM, cw.OutFluidPD, cw.OutAPD, cw.OutSupplyConn)
        ' Arguments are evaluated left to right, so GetQT does any recalculation before the two
        ' notices that GetCapacity writes are read. When GetCapacity exits early on zero capacity
        ' or a configuration error, the notices keep their earlier text.
        Console.WriteLine("CW own engine: QT {0:0} Btu/h, LDB {1:0.0} °F, LWT {2:0.0} °F, velocity {3:0.00} ft/s {4} {5}",
                          cw.GetQT(), cw.GetLDB(), cw.GetLeavingLiquidTemp(), cw.GetLeavingLiquidVelocity(), cw.FluidVelocityNotice, cw.GlycolNotice)
        Console.WriteLine("CW AHRI: {0} - {1} {2}", cw.GetARICert(), cw.GetARICertMessage(), cw.GetARIErrorMessage())
    End Sub

End Module
