Imports PPSData

Namespace FastroutingSharedData
    ' Fastrouting's readers of the installation's folders, on the installation of the collection.
    <Collection(InstalledSuite.Name)>
    Public Class InstalledPPSDataTests
        Private Function User() As SelnoTix.Legacy.LegacyPPSUser
            Dim account As New SelnoTix.Legacy.LegacyPPSAccount(1, "LON", True, "London Air", New SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(Installation.SharedFolder, "EGLL")))
            Return New SelnoTix.Legacy.LegacyPPSUser(1, "LONanna", "pw", account, True)
        End Function

        ' An aircraft file of 1000-byte blocks: name (block 1), ident (block 2), the level table
        ' (block 10) and speeds (block 12) give the cruise speed.
        <Fact>
        Public Sub AircraftProfileFile()
            Installation.WriteAircraftFile(User(), "A320", 99, "A320 TEST", 1000, "DAIPA")
            Dim acft As New clsAcftData()
            acft.Load(User(), "A320")
            Assert.Equal(12, acft.Configurations.Count)
            Assert.Equal("A320 TEST", acft.Name.Trim())
            Assert.Equal("DAIPA", acft.Ident.Trim())
            Assert.Equal(440, acft.Speed)
            ' 340 lies nearer 330 than 370
            Assert.Equal(450, acft.GetCruiseSpeed(340))
        End Sub

        ' The SID/STAR closures of the company's CSV (a blank Active counts as active, so closed), closures
        ' for all SIDs after the specific ones. The
        ' installer's column definitions (.csc) and CSV list stand in the program data configuration folder.
        <Fact>
        Public Sub SidStarClosuresFromCsv()
            Dim config = SelnoTix.Legacy.MFileLocationsManager.Instance().ProgramDataConfigurationDir()
            Directory.CreateDirectory(config)
            Dim installed = {Path.Combine(config, "PPS8CSV.csc"), Path.Combine(config, "PPS8CSV.CSV"), Path.Combine(config, "SIDSTARAvlb.csc")}
            Try
                File.WriteAllText(installed(0), "CSVFile;Description")
                File.WriteAllText(installed(1), "SIDSTARAvlb.csv" & vbCrLf)
                File.WriteAllText(installed(2), "PointTypeId;PtId;SIDSTARId;AptId;Active;FromToAPT;Rwy;DOW;ValidFrom;ValidTo;Remarks")
                Dim reader As New clsSIDSTARAvlbCSV(User())
                Assert.Empty(reader.Load())
                Dim csv = SelnoTix.Legacy.MFileLocationsManager.Instance().GetCSVFilePath(User(), "SIDSTARAvlb.csv")
                File.AppendAllText(csv, vbCrLf & "SID;ALL;ALL;EDDF;False;EDDF;;;;;" & vbCrLf & "STAR;ABC;ABC1A;EDDB;;EDDB;25L;1234567;;;closed" & vbCrLf)
                Dim closures = reader.Load()
                Assert.Equal({"ABC1A", "ALL"}, closures.Select(Function(c) c.SIDSTARId))
                Assert.False(closures(0).Open)
                Assert.True(closures(1).Open)
                Assert.Equal("25L", closures(0).Rwy)
            Finally
                For Each f In installed
                    File.Delete(f)
                Next
            End Try
        End Sub

        ' A closure CSV of an older installation, without the columns from FromToAPT on, gets them added
        ' when it is loaded, and its closures are read.
        <Fact>
        Public Sub OlderSidStarCsvIsUpgradedOnLoad()
            Dim config = SelnoTix.Legacy.MFileLocationsManager.Instance().ProgramDataConfigurationDir()
            Directory.CreateDirectory(config)
            Dim written As New List(Of String) From {Path.Combine(config, "PPS8CSV.csc"), Path.Combine(config, "PPS8CSV.CSV"), Path.Combine(config, "SIDSTARAvlb.csc")}
            Try
                File.WriteAllText(written(0), "CSVFile;Description")
                File.WriteAllText(written(1), "SIDSTARAvlb.csv" & vbCrLf)
                File.WriteAllText(written(2), "PointTypeId;PtId;SIDSTARId;AptId;Active")
                Dim csv = SelnoTix.Legacy.MFileLocationsManager.Instance().GetCSVFilePath(User(), "SIDSTARAvlb.csv")
                written.AddRange({csv, csv & ".old"})
                File.WriteAllText(csv, "PointTypeId;PtId;SIDSTARId;AptId;Active" & vbCrLf & "SID;ANEKI;ANEK1A;EDDF;True" & vbCrLf)
                Dim closures = New clsSIDSTARAvlbCSV(User()).Load()
                Assert.Equal("ANEK1A", closures.Single().SIDSTARId)
                Assert.False(closures(0).Open)
                Assert.EndsWith(";Remarks", File.ReadAllLines(csv)(0))
            Finally
                For Each f In written
                    File.Delete(f)
                Next
            End Try
        End Sub

        ' A CSV file keeps its data when no column definition (.csc) stands beside it and it is saved
        ' and read again, and when a later row is as wide as the definition but the header is not.
        <Fact>
        Public Sub CsvFileKeepsItsData()
            Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "p093", Guid.NewGuid().ToString("N"))).FullName
            Try
                Dim plain = New FileInfo(Path.Combine(dir, "plain.csv"))
                File.WriteAllText(plain.FullName, "ID;Name" & vbCrLf & "WP1;First" & vbCrLf)
                Dim csv As New CSVFile()
                csv.loadCSV(plain)
                csv.saveCSV()
                csv.loadCSV(New FileInfo(plain.FullName))
                Assert.Equal("First", CStr(csv.CSVDataset.Tables(0).Rows(0)(2)))
                File.WriteAllText(Path.Combine(dir, "wide.csc"), "A;B;C")
                File.WriteAllText(Path.Combine(dir, "wide.csv"), "A;B" & vbCrLf & "1;2" & vbCrLf & "3;4;5" & vbCrLf)
                csv.loadCSV(New FileInfo(Path.Combine(dir, "wide.csv")))
                Dim rows = csv.CSVDataset.Tables(0).Rows
                Assert.Equal("1;2;;3;4;5", String.Join(";", rows(0).ItemArray.Skip(1)) & ";" & String.Join(";", rows(1).ItemArray.Skip(1)))
            Finally
                Directory.Delete(dir, True)
            End Try
        End Sub

    End Class
End Namespace
