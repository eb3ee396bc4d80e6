Imports FindCAD.Tests.StandIn

''' <summary>The rules the jobs rest on: version ranges, the BricsCAD registry places, the SID filter.</summary>
Public Class RuleTests

    <Fact>
    Sub RangesIncludeTheirEndsAndAZeroBricsCADMaximumHasNoLimit()
        Using s As New StandIn()
            ' Each value equals an installed version (v20, 2019) or is 0, so both installs succeed
            ' only if ends are inclusive and a 0 maximum sets no limit.
            s.SetLine(2, "20")
            s.SetLine(3, "0")
            s.SetLine(4, "2019")
            s.SetLine(5, "2019")
            s.RunAlone("I", "BricsCAD")
            s.RunAlone("I", "AutoCAD")
            Assert.Contains(";;;BEGIN CODE FOR CadTools", s.Lsp)
            ' A count of 2 shows that the AutoCAD install added its entry.
            Assert.Equal("2", s.Value(HKCU & Appload & "startup", "NumStartup"))
        End Using
    End Sub

    ''' <summary>A 32-bit BricsCAD, in the native key or under Wow6432Node, gets its profile values without the x64 suffix.</summary>
    <Theory>
    <InlineData("software/bricsys/bricscad/v20")>
    <InlineData("software/wow6432node/bricsys/bricscad/v20")>
    Sub A32BitBricsCADIsFoundAndConfigured(place As String)
        Using s As New StandIn()
            For Each hive As String In {HKLM, HKCU}
                IO.Directory.CreateDirectory(s.Root & "/" & hive & place)
                IO.Directory.Move(s.Root & "/" & hive & BricsKey, s.Root & "/" & hive & place & "/en_us")
            Next
            s.RunAlone("I", "BricsCAD")
            Assert.Contains(";;;BEGIN CODE FOR CadTools", s.Lsp)
            ' In both places, the profile value is read from the native v20 path.
            Assert.Equal("1", s.Value(HKCU & "software/bricsys/bricscad/v20/en_us/profiles/meccanica", "Security"))
        End Using
    End Sub

    <Fact>
    Sub LoaderGoesToEveryAccountHiveButNotToSystemHives()
        Using s As New StandIn()
            IO.Directory.CreateDirectory(s.Root & "/registry/Users/S-1-5-18")
            IO.Directory.CreateDirectory(s.Root & "/registry/Users/S-1-5-21-1-2-3-1001")
            s.RunAlone("I", "AutoCAD")
            ' The account hive's folder is read back lowercased.
            Assert.NotNull(s.Value("registry/Users/s-1-5-21-1-2-3-1001/" & Acad & "applications/acadappload", "LOADER"))
            ' The short SID folder must get no lowercase hive written beside it.
            Assert.False(IO.Directory.Exists(s.Root & "/registry/Users/s-1-5-18"))
        End Using
    End Sub
End Class
