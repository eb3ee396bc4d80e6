Imports FindCAD.Tests.StandIn

''' <summary>One test a job, each running FindCAD.exe as a user does on a fresh stand-in.</summary>
Public Class JobTests
    ''' <summary>
    ''' Both patterns are anchored regular expressions for xdotool's name search, so a window whose
    ''' title only contains this text does not match.
    ''' </summary>
    Const Form As String = "^SelviVel - FindCAD 5.2$"
    Const Chiudi As String = "^Chiudi senza applicare modifica$"

    Private Shared Function Block(s As StandIn) As String
        ' Expected text of the block the install appends after the user's own lines: four lines
        ' joined with LF and ending in one LF, so the comparison with Lsp is exact to the byte.
        ' Inside the Lisp string, the doubled backslash before CadTools.lsp is one escaped
        ' backslash.
        Return String.Join(vbLf, ";;;BEGIN CODE FOR CadTools",
                           "(setvar ""TRUSTEDPATHS"" (strcat (getvar ""TRUSTEDPATHS"") "";" & s.App & """))",
                           "(load """ & s.App & "\\CadTools.lsp"")", ";;;END CODE FOR CadTools") & vbLf
    End Function

    ''' <summary>Chiudi, then Yes: the program ends, and Mono writes its registry out.</summary>
    Private Shared Sub CloseWithYes(s As StandIn)
        s.Click(Chiudi)
        ' Waits first, so Mono has written its registry files before Yes ends the process.
        Threading.Thread.Sleep(WriteDelay)
        s.Click("^Yes$")
        Assert.True(s.Ended())
    End Sub

    <Fact>
    Sub InstallFromTheWindowAddsThePlugInToBothCads()
        Using s As New StandIn()
            s.Start()
            ' Two clicks at fixed offsets inside the main form, then Ok, then Enter on the
            ' resulting message box, which ends the program.
            s.Click(Form, 21, 54)
            s.Click(Form, 21, 71)
            s.Click("^Ok$")
            s.PressEnterOnBox()
            Assert.True(s.Ended())
            Assert.Equal(UserLine & vbLf & Block(s), s.Lsp)
            Dim profile As String = HKCU & "software/bricsys/bricscad/v20x64/en_us/profiles/meccanica"
            Assert.Equal("1", s.Value(profile, "Security"))
            Assert.Equal("1", s.Value(profile & "/config", "ACADLSPASDOC"))
            ' The LOADER value goes to all three hives, but the startup list below is checked only
            ' in HKCU and HKU.
            For Each hive As String In {HKCU, HKLM, HKU}
                Assert.Equal("C:\Program Files\Autodesk\AutoCAD 2019\Appload.arx", s.Value(hive & Acad & "applications/acadappload", "LOADER"))
            Next
            For Each hive As String In {HKCU, HKU}
                Assert.Equal("2", s.Value(hive & Appload & "startup", "NumStartup"))
                Assert.Equal(s.App & "\CadTools.lsp", s.Value(hive & Appload & "startup", "2Startup"))
                Assert.Equal(s.App & "\CadTools.lsp", s.Value(hive & Appload & "history", "1Startup"))
            Next
            ' Neither spelling of the user's classes hive may be created.
            Assert.False(IO.Directory.Exists(s.Root & "/registry/Users/" & Sid.ToLower() & "_classes"))
            Assert.False(IO.Directory.Exists(s.Root & "/registry/Users/" & Sid & "_Classes/software"))
        End Using
    End Sub

    <Fact>
    Sub OkWithNothingCheckedShowsAnErrorAndWritesNothing()
        Using s As New StandIn()
            Dim before As String = s.Snapshot()
            s.Start()
            s.Click("^Ok$")
            s.PressEnterOnBox()
            ' The error box leaves the program open; Ended(3) only waits three seconds before the
            ' close.
            Assert.False(s.Ended(3))
            CloseWithYes(s)
            Assert.Equal(before, s.Snapshot())
        End Using
    End Sub

    <Fact>
    Sub InstallByItselfTwiceLeavesOneBlockAndOneStartupEntry()
        Using s As New StandIn()
            ' Installing each CAD twice must change nothing the second time.
            For i As Integer = 1 To 2
                s.RunAlone("I", "BricsCAD")
                s.RunAlone("I", "AutoCAD")
            Next
            Assert.Equal(UserLine & vbLf & Block(s), s.Lsp)
            For Each hive As String In {HKCU, HKU}
                Assert.Equal("2", s.Value(hive & Appload & "startup", "NumStartup"))
                Assert.Null(s.Value(hive & Appload & "startup", "3Startup"))
            Next
        End Using
    End Sub

    <Fact>
    Sub RemoveTakesOutTheBlockAndTheStartupEntry()
        Using s As New StandIn()
            ' The trailing comment holds a non-ASCII letter, and the file is written in code page
            ' 1252, so the exact match at the end shows removal keeps the user's line and its
            ' encoding.
            Dim ansi As String = UserLine & " ; quote in mm, città"
            IO.File.WriteAllText(s.Root & "/BricsCAD/Support/on_doc_load.lsp", ansi & vbLf, Text.Encoding.GetEncoding(1252))
            s.RunAlone("I", "BricsCAD")
            s.RunAlone("I", "AutoCAD")
            For Each hive As String In {HKCU, HKU} ' a file the user adds to the suite after the plug-in
                Dim file As String = s.Root & "/" & hive & Appload & "startup/values.xml"
                ' Appends a third startup entry behind the plug-in's entry and raises the count
                ' from 2 to 3.
                IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(">2<", ">3<").Replace("</values>", "<value name=""3Startup"" type=""string"">C:\Quote.lsp</value></values>"))
            Next
            s.Start("-U")
            s.PressEnterOnBox()
            Assert.True(s.Ended())
            Assert.Equal(ansi & vbLf, s.Lsp)
            For Each hive As String In {HKCU, HKU}
                ' After removal, the entries close up: C:\Quote.lsp moves from 3 to 2, the count
                ' drops back to 2, and entry 1 is untouched.
                Assert.Equal("2", s.Value(hive & Appload & "startup", "NumStartup"))
                Assert.NotNull(s.Value(hive & Appload & "startup", "1Startup"))
                Assert.Equal("C:\Quote.lsp", s.Value(hive & Appload & "startup", "2Startup"))
                Assert.Null(s.Value(hive & Appload & "startup", "3Startup"))
            Next
        End Using
    End Sub

    <Fact>
    Sub CloseAsksAndOnlyYesEnds()
        Using s As New StandIn()
            s.Start()
            s.Click(Chiudi)
            s.Click("^No$")
            ' After No, the program must still be running three seconds later.
            Assert.False(s.Ended(3))
            CloseWithYes(s)
        End Using
    End Sub

    <Fact>
    Sub FindCadLngTranslatesUpToTheFirstBlankLine()
        Using s As New StandIn()
            ' The blank line ends the file as far as translation goes, so only the first pair
            ' takes effect.
            IO.File.WriteAllText(s.App & "/FindCAD.lng", "Chiudi senza applicare modifica=Chiudi così" & vbCrLf & vbCrLf &
                                 "Selezionare l'installazione del CAD al quale aggiungere=Scegliere il CAD" & vbCrLf, Text.Encoding.GetEncoding(1252))
            s.Start()
            Assert.Equal("Chiudi così", s.Name("^Chiudi"))
            ' The label keeps its untranslated text with its colon, and the pattern accepts either
            ' wording, so a wrong translation fails on the value, not on a missing window.
            Assert.Equal("Selezionare l'installazione del CAD al quale aggiungere:", s.Name("^Selezionare|^Scegliere"))
        End Using
    End Sub

    <Fact>
    Sub WithoutFindCadTxtOrACadInRangeNothingIsWritten()
        Using s As New StandIn()
            Dim before As String = s.Snapshot()
            ' Deleted after the snapshot; Snapshot skips app/ anyway.
            IO.File.Delete(s.App & "/FindCAD.txt")
            s.Start()
            s.PressEnterOnBox()
            Assert.True(s.Ended())
            Assert.Equal(before, s.Snapshot())
        End Using
        Using s As New StandIn()
            s.SetLine(2, "21")
            s.SetLine(5, "2018")
            Dim before As String = s.Snapshot()
            s.Start()
            s.PressEnterOnBox()
            ' Out of range, an error window stays open until Chiudi and Yes.
            Assert.NotNull(s.Window("^ERROR = "))
            CloseWithYes(s)
            Assert.Equal(before, s.Snapshot())
        End Using
    End Sub

    <Fact>
    Sub ClickOnTheLogoOpensTheCredits()
        Using s As New StandIn()
            s.Start()
            s.Click(Form, 40, 258)
            s.PressEnterOnBox()
            ' After the box is dismissed, the program must keep running.
            Assert.False(s.Ended(2))
        End Using
    End Sub
End Class
