' Runs the built YaFooGO.exe under mono as a user does: ja_JP.SJIS locale, stubs/ first on PATH,
' Shift_JIS (code page 932) bytes on its input.
Public Class YaFooGOTests

    ''' <summary>
    ''' Shared by every run: input is encoded with it, stdout and stderr are decoded with it, and
    ''' fixture files are written with it, so every byte that crosses the process boundary is code
    ''' page 932.
    ''' </summary>
    Shared ReadOnly sjis As Encoding = CodePagesEncodingProvider.Instance.GetEncoding(932)
    Shared ReadOnly root As String = FindRoot(AppContext.BaseDirectory)

    ''' <summary>
    ''' Climbs one directory at a time from the test binaries' folder and returns the first folder,
    ''' including the starting one, that contains a stubs directory.
    ''' </summary>
    Shared Function FindRoot(dir As String) As String
        Do Until Directory.Exists(Path.Combine(dir, "stubs"))
            dir = Path.GetFullPath(Path.Combine(dir, ".."))
        Loop
        Return dir
    End Function

    ' Returns standard output and standard error, lines joined by vbLf.
    Shared Function Run(input As String, Optional args As String = "", Optional workdir As String = Nothing,
                        Optional withAwk As Boolean = True, Optional tmpdir As String = Nothing) As String()
        ' The args value is appended after a single space exactly as given, so each word in it
        ' reaches the program as a separate argument.
        Dim startinfo As New ProcessStartInfo("mono", Path.Combine(root, "src/bin/Debug/net48/YaFooGO.exe") + " " + args)
        startinfo.RedirectStandardInput = True
        startinfo.RedirectStandardOutput = True
        startinfo.RedirectStandardError = True
        startinfo.StandardOutputEncoding = sjis
        startinfo.StandardErrorEncoding = sjis
        startinfo.WorkingDirectory = If(workdir, root)
        startinfo.Environment("LC_ALL") = "ja_JP.SJIS"
        ' Putting stubs first makes its tools win over any system copies; when withAwk is False,
        ' PATH is left as it was.
        If withAwk Then startinfo.Environment("PATH") = Path.Combine(root, "stubs") + ":" + startinfo.Environment("PATH")
        If tmpdir IsNot Nothing Then startinfo.Environment("TMPDIR") = tmpdir
        Using p = Process.Start(startinfo)
            ' The input is written as raw Shift_JIS bytes through BaseStream, bypassing the
            ' writer's own encoding, and closing the stream afterwards gives the program end of
            ' input.
            Dim data = sjis.GetBytes(input)
            p.StandardInput.BaseStream.Write(data, 0, data.Length)
            p.StandardInput.Close()
            Dim out = p.StandardOutput.ReadToEnd()
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            ' Index 0 holds standard output and index 1 holds standard error; callers pick one of
            ' them.
            Return {out, err}
        End Using
    End Function

    ''' <summary>
    ''' Wraps the text between the start and end section markers and returns only standard output.
    ''' </summary>
    Shared Function Report(text As String) As String
        Return Run("【発明の詳細な説明】" + vbLf + text + vbLf + "【符号の説明】" + vbLf)(0)
    End Function

    Shared Function NewDir() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Sub SignTableSortedBySignNumber()
        ' The expected order is numeric rather than textual (2, 10, 20, then Ｓ2 before Ｓ10), and
        ' plain numbers come before the Ｓ-prefixed ones.
        Dim out = Report("ローラ２０は軸１０に付く。ステップＳ１０の前にステップＳ２を行う。ギア２とローラ２０。")
        Assert.Contains("【符号の説明】" + vbLf + "２…ギア" + vbLf + "１０…軸" + vbLf + "２０…ローラ" + vbLf +
                        "Ｓ２…ステップ" + vbLf + "Ｓ１０…ステップ" + vbLf, out)
        Assert.Contains(vbLf + "　２…ギア、１０…軸、２０…ローラ、Ｓ２…ステップ、Ｓ１０…ステップ。" + vbLf, out)
        ' The folder name contains a space, which checks that a TMPDIR with a space still works;
        ' this run also has no end marker.
        Dim spaced = Directory.CreateDirectory(Path.Combine(NewDir(), "temp folder")).FullName
        Assert.Contains(vbLf + "　２…ギア。" + vbLf, Run("【発明の詳細な説明】" + vbLf + "ギア２。" + vbLf, tmpdir:=spaced)(0))
    End Sub

    <Fact>
    Sub SignCheckMarksConflictsAndListsAllowedPrefix()
        Dim out = Report("ローラ２０は、アーム２０に付く。ローラ２１は、駆動ローラ２１とも呼ぶ。ギア２は、直接ギア２とも呼ぶ。")
        ' A number reused with a different name gets ● on the later entry, while a prefixed name
        ' gets ▼ on its second line.
        Assert.Contains(vbLf + "２…ギア" + vbLf + "２０…アーム" + vbLf + "●２０…ローラ" + vbLf +
                        "２１…ローラ" + vbLf + "▼２１…駆動ローラ" + vbLf, out)
        Assert.Contains(vbLf + "　２…ギア、２０…アーム、●２０…ローラ、２１…ローラ、▼２１…駆動ローラ。" + vbLf, out)
        Assert.Contains("許容接頭辞除外リスト", out)
        ' The name with the allowed prefix appears again alone, in its own block just before the
        ' ===== separator.
        Assert.Contains(vbLf + vbLf + "２…直接ギア" + vbLf + vbLf + "=====", out)
    End Sub

    <Fact>
    Sub NoiseAndOmissionsAreNotTaken()
        Dim out = Report("特開２０１０－１２３４５６号公報の装置１。実施例１０では２０２０年１月に膜厚１５μｍとした。" +
                         "数式５、各部材６、濃度７ｐｐｍ、ローラ，と上記ローラ８。")
        ' Of all the candidates in the text, only 装置１ and ローラ８ are expected to become entries.
        Assert.Contains(vbLf + "　１…装置、８…ローラ。" + vbLf, out)
    End Sub

    <Fact>
    Sub FigureDescriptionsSortedByNumber()
        Dim out = Report("図１０は、本実施形態の制御を示すフローチャートである。" + vbLf +
                         "図２は、本実施形態のローラの側面図である。" + vbLf +
                         "図１は、本実施形態の装置の斜視図である。図１に示すように、装置１はギア２を備える。")
        ' Figures sort numerically, so 図１０ comes after 図２; each lead-in 本実施形態の becomes
        ' 本発明の一実施形態に係る; and this section ends the output.
        Assert.EndsWith("【図面の簡単な説明】" + vbLf +
                        "　　【図１】　本発明の一実施形態に係る装置の斜視図である。" + vbLf +
                        "　　【図２】　本発明の一実施形態に係るローラの側面図である。" + vbLf +
                        "　　【図１０】　本発明の一実施形態に係る制御を示すフローチャートである。" + vbLf, out)
    End Sub

    <Fact>
    Sub OptionsFileInWorkingDirectory()
        Dim dir = NewDir()
        ' The options file sits in the working directory: it lists a protected term, and its
        ' 【ハイフン】 line sets ： as the separator in place of ….
        File.WriteAllText(Path.Combine(dir, "YAFooGo_Options.txt"),
                          "＃ 保護する用語" + vbLf + "かしめ部材" + vbLf + "【ハイフン】" + vbTab + "：" + vbLf, sjis)
        Dim out = Run("【発明の詳細な説明】" + vbLf + "かしめ部材６０とギア２。" + vbLf, workdir:=dir)(0)
        Assert.Contains(vbLf + "　２：ギア、６０：かしめ部材。" + vbLf, out)
    End Sub

    <Fact>
    Sub ArgumentsAreReadBeforeTheData()
        Dim extra = Path.Combine(NewDir(), "extra.txt")
        File.WriteAllText(extra, "【発明の詳細な説明】" + vbLf + "ギア７。" + vbLf, sjis)
        ' The file argument is read before stdin, so its start marker also covers アーム８, which
        ' arrives on stdin without a marker.
        Dim out = Run("アーム８。" + vbLf, args:=extra)(0)
        Assert.Contains(vbLf + "　７…ギア、８…アーム。" + vbLf, out)
    End Sub

    <Fact>
    Sub MissingAwkIsReportedAndTheTemporaryFileDeleted()
        Dim tmp = NewDir()
        Dim result = Run("ギア２。" + vbLf, withAwk:=False, tmpdir:=tmp)
        Assert.Contains("YaFooGO.exeの実行には　mawk.exe　が必要です。", result(1))
        Assert.NotEqual("", result(0))
        ' The temporary directory must be empty afterwards, even though the program stopped for
        ' lack of awk.
        Assert.Empty(Directory.GetFileSystemEntries(tmp))
    End Sub

    <Fact>
    Sub EmptyInputPrintsHeadings()
        Dim out = Run("")(0)
        ' With no input, both styles still print their headings, with empty bodies.
        Assert.Contains("【符号の説明】" + vbLf + vbLf + vbLf + "======== style 2 ==========", out)
        Assert.Contains("【符号の説明】" + vbLf + "。" + vbLf, out)
        Assert.EndsWith("【図面の簡単な説明】" + vbLf, out)
    End Sub

    <Fact>
    Sub StartAndEndMarkersBoundTheSection()
        Dim out = Run("軸９。" + vbLf + "【発明の詳細な説明】" + vbLf + "ギア２。" + vbLf + "【符号の説明】" + vbLf + "アーム３。" + vbLf)(0)
        ' Only ギア２, which lies between the markers, is expected on the style-2 line.
        Assert.Contains(vbLf + "　２…ギア。" + vbLf, out)
    End Sub

    <Fact>
    Sub AllowedPrefixOnTheEntrySortedFirst()
        Dim out = Report("ローラ６と、２回ローラ６。")
        ' 2回ローラ６ causes no conflict: the table keeps ローラ, and the prefixed name goes to the later
        ' list.
        Assert.Contains("【符号の説明】" + vbLf + "６…ローラ" + vbLf + vbLf, out)
        Assert.Contains(vbLf + vbLf + "６…２回ローラ" + vbLf + vbLf + "=====", out)
    End Sub

    <Fact>
    Sub FigureLeadInFollowsTheSentence()
        Dim out = Report("図３は、実施例２の断面図である。" + vbLf + "図４は、本実施例の正面図である。" + vbLf + "図５は、回路を示す。")
        ' 実施例２ keeps its number behind 本発明の, while a sentence with no lead-in, like 図５'s, is
        ' copied unchanged.
        Assert.Contains(vbLf + "　　【図３】　本発明の実施例２の断面図である。" + vbLf +
                        "　　【図４】　本発明の一実施例に係る正面図である。" + vbLf +
                        "　　【図５】　回路を示す。" + vbLf, out)
    End Sub

End Class
