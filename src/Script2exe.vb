' Builds an awk program line by line and pipes it into mawk's standard input, where "-f -" makes
' mawk read it as its program text. The program turns Japanese patent-style text into a sign table
' and a figure list. When this process's own input is redirected, that input is first saved to a
' Shift_JIS temporary file, its path is passed to mawk as the data file, and the file is deleted
' after mawk exits. In the awk program, BEGIN sets default patterns and lets a tab-separated
' options file override them. The main rule then collects figure sentences and term-plus-sign
' pairs between the start and end markers, and END sorts, checks and prints them. The helper
' functions come after END, which awk allows because functions may be defined anywhere in the
' program.
Imports System.IO
Imports System.Reflection
Imports System.Text

Class Script2exe

    ''' <summary>
    ''' Runs mawk once and blocks until it exits; mawk's standard output and error are not
    ''' redirected, so its report goes straight to this console.
    ''' </summary>
    Public Shared Sub Main(args As String())
        ' "-f -" tells mawk to read its program from standard input, which is the pipe written
        ' below; user arguments and the temp-file path are appended after it.
        Dim para = " -f - "

        ' If this cannot be started, Process.Start throws and the Catch prints the requirement
        ' message.
        Dim awk = "mawk.exe"

        ' Appears only in the error text written when mawk cannot be run.
        Dim mawkver = " {1.3.3 Adaptation for MBCS (P. yedoensis R28) by SAMPLE Taro} "

        ' コマンドライン引数にオプションを行う 
        If args.Length <> 0 Then
            ' Each argument is appended after a single space, so mawk sees them after the program
            ' option, where awk treats operands as data files or var=value assignments.
            For Each arg In args
                para += " " + arg
            Next
        End If

        Dim startinfo As New ProcessStartInfo(awk)
        ' This value stands when input is not redirected; when it is, Arguments is replaced by the
        ' same text plus the quoted temporary path.
        startinfo.Arguments = para
        ' シェルを使用せずに実行指定 
        startinfo.UseShellExecute = False
        ' 標準入力をリダイレクトしてStandardInputで制御出来るようにする 
        startinfo.RedirectStandardInput = True

        ' 対象となるテキストファイルのパス 
        Dim path As String = Nothing
        Dim p As Process = Nothing


        ' 標準入力がリダイレクトされているか調べ、 
        ' リダイレクトされているときは、 
        ' 標準入力から読み取って一時ファイルを作成し、 
        ' 後でプロセスの標準入力にリダイレクトする 
        If Console.IsInputRedirected Then
            ' 一時ファイルのパスを取得する 
            path = System.IO.Path.GetTempFileName
            ' 一時ファイルを開く 
            Dim sjis As Encoding = Encoding.GetEncoding("Shift_JIS")
            ' The redirected text, as decoded by Console.In, is written re-encoded as Shift_JIS;
            ' False overwrites the empty file GetTempFileName created.
            Dim sw As New StreamWriter(path, False, sjis)

            ' 標準入力から一時ファイルに書き込む 
            ' The whole input is held in memory. Empty input yields an empty data file and empty
            ' report sections.
            sw.Write(Console.In.ReadToEnd())
            ' 閉じる 
            sw.Close()
            ' awkの引数として一時ファイルのパスも指定する 
            startinfo.Arguments = para + " """ + path + """"
        End If

        ' Only the file name of the running executable, used in the error message if mawk cannot
        ' be run.
        Dim filename = System.IO.Path.GetFileName(Assembly.GetExecutingAssembly().Location)

        ' Both a failed start and a failed write to mawk's input land in the Catch, and the
        ' temp-file deletion after the Try runs either way.
        Try
            ' コマンドを実行する 
            p = Process.Start(startinfo)

            '##############################################
            p.StandardInput.WriteLine("###################################")
            ' These header lines are awk comments and do not change the program.
            p.StandardInput.WriteLine("# YAFooGo.awk V4 2023/06/20")
            p.StandardInput.WriteLine("#" + vbTab + vbTab + vbTab + vbTab + vbTab + "By Sample Writer.")
            p.StandardInput.WriteLine("# 図面の簡単な説明")
            p.StandardInput.WriteLine("###################################")
            p.StandardInput.WriteLine("")
            ' BEGIN runs before any data record is read, so every pattern and option below is
            ' fixed before the main rule sees the first line.
            p.StandardInput.WriteLine("BEGIN{")
            ' The tab separator applies to both the options file read by getline and the data
            ' records; the options file uses it to split key from value, while the main rule only
            ' works on $0.
            p.StandardInput.WriteLine(vbTab + vbTab + "FS=""\t"";")
            p.StandardInput.WriteLine(vbTab + vbTab + "")
            ' 単語本体
            p.StandardInput.WriteLine("tango = ""[／＿０-９ａ-ｚＡ-Ｚ0-9a-zA-ZΑ-ω－ァ-ヶ亜-龠ー・]*[ァ-ヶ亜-龠ー・]+"";")
            p.StandardInput.WriteLine("")
            ' fugo is the sign that follows a term: letters, digits, Greek letters, primes,
            ' hyphens and commas. tango is always concatenated before it when searching, so a
            ' candidate is a term immediately followed by a sign.
            p.StandardInput.WriteLine("fugo = ""[′＿'’\-－０-ｚΑ-ω0-9a-zA-Z,，]+"";")
            p.StandardInput.WriteLine("")
            ' omittango is tested in END against the word part after placeholders are restored;
            ' any entry whose word matches is dropped.
            p.StandardInput.WriteLine("omittango = ""(^[各該両・])|(^[後線]$)|([表数式約第量図化略計・の]$)|" +
                                      "((同一|直接|仮想|圧力|波長|図中|前後|湿度|温度|数十|数百|鎖線|破線|適宜|" +
                                      "付記|半波|最低|文献|住友|日本)$)"";")
            p.StandardInput.WriteLine("")
            ' omitfugo is tested in END against the sign part, which by then may carry the padding
            ' added for sorting.
            p.StandardInput.WriteLine("omitfugo=""((^[^０-ｚΑ-ω0-9a-zA-Z]$)|(^[－]|[－]$)|(ｍｌ|ｐｐｍ|ｎｍ|μｍ$))"";")
            p.StandardInput.WriteLine("")

            ' noise1 covers embodiment labels, patent-document references and 請求項 followed by a
            ' number; the main rule replaces these so their digits are not read as a sign.
            p.StandardInput.WriteLine("noise1= ""([第０-９0-9]*[実施例実施の形態比較例変形例]+|" +
                                      "[国際特許文献米国特許特開特表特公実開実公][亜-龠]*|請求項)[０-９0-9ａ-ｚＡ-Ｚ]+"";")
            p.StandardInput.WriteLine("")

            ' noise2 covers conjunctions, colon, 以下/以上, forms like "1対2" and dates, all replaced
            ' before term collection.
            p.StandardInput.WriteLine("noise2=""(:|商品名|製品番号|一旦|乃至|及び|或いは|又は|且つ|更に|" +
                                      "高々|当該|[前後上下左右]記|以[下上])|" +
                                      "([０-９ａ-ｚＡ-Ｚ0-9a-zA-Z][対行線][０-９ａ-ｚＡ-Ｚ0-9a-zA-Z])|" +
                                      "([亜-龠]*[０-９0-9]+年[０-９0-9]+月[０-９0-9日]*)"";")
            p.StandardInput.WriteLine("")

            ' noise3 is stripped once from the end of each candidate before it is classified.
            p.StandardInput.WriteLine("noise3 = ""[,，]""#符号末尾のゴミ")
            p.StandardInput.WriteLine("")

            ' startp and endp are used as regexes with match(); collection turns on at a line
            ' matching startp and off after a line matching endp.
            p.StandardInput.WriteLine("startp = ""【発明の詳細な説明】""")
            p.StandardInput.WriteLine("")

            p.StandardInput.WriteLine("endp = ""【符号の説明】""")
            p.StandardInput.WriteLine("")

            ' hyphen is placed between sign and word in every printed table entry.
            p.StandardInput.WriteLine("hyphen=""…"";")
            p.StandardInput.WriteLine("")

            ' When one name under a sign is another name plus a prefix, a prefix matching prifixok
            ' moves the longer entry into a separate list instead of flagging it.
            p.StandardInput.WriteLine("prifixok = ""(同一|直接|間|[複数０-９]+回)"";")
            p.StandardInput.WriteLine("")


            '########################################################
            '外部テキストでfugo,tango変更可能とする
            '# name value (space value tabは不可）
            '# 起動時に上記を読み込み定義する

            p.StandardInput.WriteLine("#######")
            ' teigimax counts the free-form definitions gathered into Def_list, filled from index
            ' 1.
            p.StandardInput.WriteLine(vbTab + vbTab + "teigimax=0;")
            ' getline from a file returns -1 when it cannot be opened and 0 at end, so a missing
            ' options file skips the loop and leaves every default in place; the path is relative
            ' to mawk's working directory.
            p.StandardInput.WriteLine("        while( getline < ""YAFooGo_Options.txt"" > 0 ){")
            ' Lines starting with full-width ＃ are skipped by the empty branch.
            p.StandardInput.WriteLine("        " + vbTab + "if($0 ~ /^[＃]+/){   " +
                                      "#comment skip zenkaku")
            p.StandardInput.WriteLine("        " + vbTab)
            p.StandardInput.WriteLine("        " + vbTab + "}else if($1 ~ /^【DEBUG】/){")
            ' DEBUG becomes 1 only when the value field is exactly 1; it controls the echo at the
            ' end of the loop.
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 == 1) DEBUG=1;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "else DEBUG=0;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine("        " + vbTab + "}else if($1 ~ /^【開始位置】/){")
            ' Each keyed line replaces its default only when the value field is non-empty, so a
            ' key with nothing after the tab keeps the built-in pattern; the keys below follow the
            ' same rule.
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != startp) startp = $2;")
            p.StandardInput.WriteLine("       " +
                                      vbTab + vbTab + "")
            p.StandardInput.WriteLine("        " + vbTab + "}else if($1 ~ /^【終了位置】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != endp) endp = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine("        " + vbTab + "}else if($1 ~ /^【単語定義】/){")
            p.StandardInput.WriteLine("#        " + vbTab + vbTab + "print $2;")
            ' Overriding tango or fugo also changes how END splits a candidate into word and sign,
            ' since that split reuses fugo.
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != tango) tango = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【符号定義】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != fugo) fugo = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【ハイフン】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != hyphen) hyphen = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【除外単語定義】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != omittango) omittango = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【除外符号定義】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != omitfugo) omitfugo = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【許容接頭辞定義】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != prifixok) prifixok = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【ノイズ定義１】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != noise1) noise1 = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【ノイズ定義２】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != noise2) noise2 = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /^【ノイズ定義３】/){")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "if($2 != """" && $2 != noise3) noise3 = $2;")
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "")
            ' Any other line whose first field has at least two characters becomes a definition;
            ' one-character first fields are ignored.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}else if($1 ~ /..+/){")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "   Def_list[++teigimax]= $1;")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}")
            ' With DEBUG on, each non-comment options line is echoed before the report.
            p.StandardInput.WriteLine("       " + vbTab + vbTab + "if(DEBUG==1 && $0 !~ /^[＃]+/) print $0;")
            p.StandardInput.WriteLine(vbTab + "    }")

            '########################################################

            p.StandardInput.WriteLine("###################")
            ' ノイズ変換用配列
            p.StandardInput.WriteLine("knum=split(""アイウエオカキクケコサシスセソタチツテトナニヌネノハヒフヘホマミムメモ"",kana,"""");")
            p.StandardInput.WriteLine("")
            '########################################################
            p.StandardInput.WriteLine("#teigi sort by length")
            ' Sorting definitions longest first means a definition that contains a shorter one is
            ' replaced as a whole before the shorter one can cut it apart.
            p.StandardInput.WriteLine(vbTab + vbTab + "lengqsort(Def_list,1,teigimax);")
            p.StandardInput.WriteLine("#for( x=1; x <= teigimax;x++ ) print Def_list[x];")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("      for( x=1; x <= teigimax;x++ ){")
            ' Each definition gets its own all-katakana placeholder from randstr, so once
            ' substituted it falls inside tango's classes and is collected as one term even if the
            ' definition holds characters tango lacks.
            p.StandardInput.WriteLine("        Chikan[x] = randstr(knum);")
            p.StandardInput.WriteLine("      }")
            p.StandardInput.WriteLine("")

            ' numword counts the entries END stores in outbuf, filled from index 1.
            p.StandardInput.WriteLine(vbTab + "numword=0")
            p.StandardInput.WriteLine(vbTab + "nofc=0")
            ' zinflag is 0 here and nothing else in the program assigns it, so the figure block
            ' below runs for every record.
            p.StandardInput.WriteLine(vbTab + "zinflag=0")
            p.StandardInput.WriteLine("}")
            '##############################################
            p.StandardInput.WriteLine("################main loop############################")
            ' The main rule has no pattern, so it runs once per data record: first the figure scan
            ' on a copy of the line, then term collection when inside the markers.
            p.StandardInput.WriteLine("{")
            p.StandardInput.WriteLine("#" + vbTab + "if($0~/【図面の簡単な説明】/) zinflag=1;")
            p.StandardInput.WriteLine("#" + vbTab + "if($0~/【発明を実施するための形態】/) zinflag=0;")
            p.StandardInput.WriteLine(vbTab + "")
            p.StandardInput.WriteLine("#ZUMEN")
            p.StandardInput.WriteLine(vbTab + "if(zinflag==0){")
            p.StandardInput.WriteLine(vbTab + vbTab + "zumen = $0;")
            ' The first reference like 前述の図１, with any following ids or ranges, is appended to
            ' zerr. The gsub that follows blanks only references starting with 下記, 後記, 後述, 前述 or
            ' 上述, so those with 前記, 上記 or 既述 remain in zumen for the scans below.
            p.StandardInput.WriteLine(vbTab + vbTab +
                                      "match(zumen,/(前記|下記|上記|後記|既述|前述|上述|後述)" +
                                      "(の|した|する)図[０-９Ａ-Ｚａ-ｚ]+" +
                                      "[図０-９Ａ-Ｚａ-ｚ－，、および及びから～乃至]*/)")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "ids= substr(zumen,RSTART,RLENGTH);")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "if(ids!="""") zerr= zerr substr(zumen,RSTART,RLENGTH) ""\n"";")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("                gsub(/(下記|後記|後述|前述|上述)(の|した|する)" +
                                      "図[０-９Ａ-Ｚａ-ｚ]+" +
                                      "[図０-９Ａ-Ｚａ-ｚ－，、および及びから～乃至]*/,"" "",zumen)")
            p.StandardInput.WriteLine("")
            ' Figure ranges such as 図１～図３ are recorded the same way and then blanked, so their ids
            ' are not taken as single figure sentences.
            p.StandardInput.WriteLine(vbTab + vbTab + "match(zumen,/" +
                                      "図[０-９Ａ-Ｚａ-ｚ]+[－から～乃至]+" +
                                      "[図０-９Ａ-Ｚａ-ｚ，、]+/)")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "ids= substr(zumen,RSTART,RLENGTH);")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "if(ids!="""") zerr= zerr substr(zumen,RSTART,RLENGTH) ""\n"";")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("                gsub(/図[０-９Ａ-Ｚａ-ｚ]+[－から～乃至]+" +
                                      "[図０-９Ａ-Ｚａ-ｚ，、]+/,"" "",zumen)")
            ' Blanks an id glued to a preceding name character, so the loop below only sees ids
            ' that stand on their own.
            p.StandardInput.WriteLine("                gsub(/" +
                                      "[＿０-ｚ0-zΑ-ω～－ァ-ヶ亜-龠ー・]図[０-９Ａ-Ｚａ-ｚ]+/,"" "",zumen)" +
                                      " #部品名に図を含むものを削除")
            p.StandardInput.WriteLine("")
            ' Each pass takes the first id that starts the line or follows a character outside the
            ' name classes; the loop ends when no such id is left in zumen.
            p.StandardInput.WriteLine("        while( dozuban != 1 && match(zumen,/([^＿０-ｚ0-zΑ-ω～－ァ-ヶ亜-龠ー・]図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*)|(^図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*)/)){")
            ' tmp runs from the match to the end of the line and includes the one preceding
            ' character, which the next sub strips so tmp begins with 図.
            p.StandardInput.WriteLine("                tmp = substr(zumen,RSTART);")
            p.StandardInput.WriteLine("                sub(/^[^＿０-ｚ0-zΑ-ω～－ァ-ヶ亜-龠ー・]/,"""",tmp);")
            p.StandardInput.WriteLine("                match(tmp,/図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*/);")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "zzz=substr(tmp,RSTART,RLENGTH);")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "if(!(zzz in zuban)) zujun[iii++]= zzz; #図の出現順序記録")
            p.StandardInput.WriteLine("                " + vbTab + "zuban[zzz]; ")
            p.StandardInput.WriteLine("")
            ' A sentence starting "図N は" counts as that figure's own description: the id is marked
            ' in wazuban and the rest of the line becomes a zumei key. Other mentions are stored
            ' only while the id has no such sentence yet.
            p.StandardInput.WriteLine("                if(match(tmp,/^図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*は/)){")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "  wazuban[zzz];")
            p.StandardInput.WriteLine("                      zumei[tmp];")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "} else {")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "if (!(zzz in wazuban))  zumei[tmp];")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "}")
            p.StandardInput.WriteLine("")
            ' Removes the first id from zumen so the next while test moves on; without it the same
            ' match would repeat forever.
            p.StandardInput.WriteLine("                sub(/図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*/,"""",zumen);")
            p.StandardInput.WriteLine("        }")
            p.StandardInput.WriteLine(vbTab + " }")
            p.StandardInput.WriteLine("##################################")
            ' The start line itself is processed, because inclaim is set before the collection
            ' block.
            p.StandardInput.WriteLine("     if( match($0, startp) ){")
            p.StandardInput.WriteLine(vbTab + vbTab + "  inclaim =1 ; ")
            p.StandardInput.WriteLine(vbTab + "}")
            ' input_line is a working copy that the replacements below cut up, leaving $0 intact
            ' for the endp test.
            p.StandardInput.WriteLine(" " + vbTab + "input_line = $0;")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("  if(inclaim==1){")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("")

            ' ノイズ除去
            p.StandardInput.WriteLine("##### noise ####")
            p.StandardInput.WriteLine("#print ""2+++"" input_line;")
            ' noise2 is replaced before noise1, each by two hiragana that are in neither tango nor
            ' fugo, so no candidate can span removed text. For example "請求項1" becomes "はは", and
            ' its "1" is not read as a sign.
            p.StandardInput.WriteLine(vbTab + vbTab + "  gsub(noise2,""をを"",input_line);")
            p.StandardInput.WriteLine(vbTab + vbTab + "  gsub(noise1,""はは"",input_line);")
            p.StandardInput.WriteLine("#print ""3+++"" input_line;")

            ' Replacement follows the length order set in BEGIN; Def_list entries are used as
            ' regexes here.
            p.StandardInput.WriteLine(vbTab + "      for( x=1; x <= teigimax;x++)" +
                                      "{ gsub(Def_list[x],Chikan[x],input_line);}")
            p.StandardInput.WriteLine("")

            p.StandardInput.WriteLine("#### tango #####")
            ' For "ケース10を" the match is "ケース10", the term followed by its sign.
            p.StandardInput.WriteLine(vbTab + "     while(match(input_line,tango fugo)){")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "zzz=substr(input_line,RSTART,RLENGTH);")
            ' zzz is used as a regex, and its first match is replaced by two spaces that are
            ' outside both classes, so the next search continues past it.
            p.StandardInput.WriteLine("              sub(zzz,""  "",input_line);")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "sub(noise3 ""$"",""""," + "zzz);" + "#符号末尾のゴミ")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "")
            ' Candidates that still match tango alone are discarded. For example, "ケース，" has only
            ' the comma as its sign part; after the strip above it becomes "ケース" and is not kept.
            ' picked_up_list is a set, so repeats collapse into one key.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "if(!match(zzz,""^"" tango ""$"")) picked_up_list[zzz];")
            p.StandardInput.WriteLine("#" + vbTab + vbTab + vbTab + vbTab + "  gsub(/[^ぁ-ん]+/,""ん"",zzz);")
            p.StandardInput.WriteLine(vbTab + vbTab + "} ")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("   }#inclaim")
            p.StandardInput.WriteLine("         ")
            ' The end test runs after collection, so the line with endp is still processed and
            ' collection stops from the next line.
            p.StandardInput.WriteLine("         if( match($0, endp) )  inclaim =0 ;")
            p.StandardInput.WriteLine("         ")
            p.StandardInput.WriteLine("}")
            p.StandardInput.WriteLine("")
            ' END turns the candidate set into sorted sign/word entries, flags conflicting names,
            ' prints the sign table in two layouts and then the figure list.
            p.StandardInput.WriteLine("END {")
            p.StandardInput.WriteLine("#------------------------------------------------------")
            ' Supplies the 20-RLENGTH spaces used to left-pad numbers so they compare in numeric
            ' order as strings.
            p.StandardInput.WriteLine("padspace=""                                  "" ;")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine(vbTab + " for( z in picked_up_list ){")
            ' The sign runs from the leftmost position where fugo matches through to the end, and
            ' the word is everything before it. For "ケース10", pfugo is "10" and pword is "ケース".
            p.StandardInput.WriteLine(vbTab + " " + vbTab + "   match(z, fugo ""$"" );")
            p.StandardInput.WriteLine("       pfugo = substr(z,RSTART);#符号")
            p.StandardInput.WriteLine("       pword = substr(z,1,length(z)-RLENGTH);#語")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("       match(pfugo,/[０-９0-9]+/);")
            p.StandardInput.WriteLine("        if(RSTART == 1){")
            ' Signs starting with digits get 20-RLENGTH spaces plus one. "5" gets 19+1 and "10"
            ' gets 18+1, so at the first differing position "5" has a space where "10" has a
            ' digit, and "5" sorts first. Signs with no digit give RSTART 0 and stay unpadded.
            p.StandardInput.WriteLine("        " + vbTab + "pfugo = substr(padspace,1,20-RLENGTH)" + " " + "pfugo;")
            p.StandardInput.WriteLine("        }else if(RSTART >= 2){")
            p.StandardInput.WriteLine("        " + vbTab + "# head pad tail")
            ' When digits follow a prefix, the padding goes between them: "Ａ12" becomes "Ａ", 18
            ' spaces and "12", so numbers under the same prefix sort numerically.
            p.StandardInput.WriteLine(vbTab + vbTab + "  " + vbTab + "pfugo = substr(pfugo,1,RSTART-1) " +
                         "substr(padspace,1,20-RLENGTH) substr(pfugo,RSTART);")
            p.StandardInput.WriteLine("#       " + vbTab + "print RLENGTH,""==="",pfugo,head;")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("        }" + vbTab)
            ' Placeholders are turned back into their definitions only in the word part, since the
            ' sign classes hold no katakana.
            p.StandardInput.WriteLine(vbTab + vbTab + "    " +
                                      "for( x=1; x <= teigimax ; x++ )" +
                                      "{gsub(Chikan[x],Def_list[x], pword);}")
            p.StandardInput.WriteLine(vbTab + vbTab + "    ")
            ' Surviving entries are stored as padded sign, tab, word.
            p.StandardInput.WriteLine("       " + vbTab + vbTab + "if(!match(pword,omittango) && !match(pfugo,omitfugo)){")
            p.StandardInput.WriteLine("    " + vbTab + "   " + vbTab + vbTab + "jjj = pfugo ""\t"" pword;")
            p.StandardInput.WriteLine(vbTab + " " + vbTab + vbTab + vbTab +
                                      "outbuf[++numword]=jjj;")
            p.StandardInput.WriteLine(vbTab + " " + vbTab + vbTab + "}")
            p.StandardInput.WriteLine(vbTab + " }")
            p.StandardInput.WriteLine(vbTab + " ")
            p.StandardInput.WriteLine("#        for (x=1 ; x<=numword ; x++ ){")
            p.StandardInput.WriteLine("#" + vbTab + vbTab + "    " +
                                      "for( z in Chikan ){gsub(Chikan[z],z, outbuf[x]);}")
            p.StandardInput.WriteLine("#        }")
            p.StandardInput.WriteLine("")
            ' A plain ascending sort groups entries by padded sign and then by word, so every
            ' entry sharing a sign sits next to the others for the check below.
            p.StandardInput.WriteLine(vbTab + vbTab + "qsort(outbuf,1,numword);")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("### error check")
            p.StandardInput.WriteLine(vbTab + " print ""################################################""")
            p.StandardInput.WriteLine(vbTab + " print ""# 【符号表の作成&チェック】 ●▼印はエラー候補  #""")
            p.StandardInput.WriteLine(vbTab + " print ""#  YaFooGO.exe V4 : 2023/06/20                 #""")
            p.StandardInput.WriteLine(vbTab + " print ""################################################""")
            p.StandardInput.WriteLine(vbTab + vbTab + "")
            p.StandardInput.WriteLine(vbTab + vbTab + "for (x=1 ; x<=numword ; x++ ){")
            ' sub removes only the first run of ASCII spaces, which is the padding, whether it
            ' sits at the start or between a prefix and the digits.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "sub(""[ ]+"","""",outbuf[x]);")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "split(outbuf[x],FugoTango,""\t"");")
            p.StandardInput.WriteLine("")
            ' An entry whose sign equals its word is skipped before oldfugo and oldword are
            ' updated, so the next entry is compared with the last kept one.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab +
                                      "if(FugoTango[1]==FugoTango[2]){ continue;}")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "")
            p.StandardInput.WriteLine("#print ""buf="",outbuf[x];")
            ' From here on outbuf[x] holds the printable sign-hyphen-word form.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "outbuf[x]=FugoTango[1]" +
                                      " hyphen FugoTango[2];")
            ' Two different names share one sign here. Unrelated names get ●. When the shorter
            ' name ends the longer one, a prifixok match on the part of pL before it marks x or x-1,
            ' whichever holds pL, and otherwise the current entry gets a leading ▼.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "if(FugoTango[1]==oldfugo && FugoTango[2] != oldword){")
            ' On equal lengths the previous word is taken as pL.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "if(length(FugoTango[2]) > " +
                         "length(oldword)){")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + "pL=FugoTango[2];pS=oldword;")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "}else{")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + " " + vbTab + "pL=oldword;pS=FugoTango[2];")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "}")
            p.StandardInput.WriteLine("")
            ' pS is used as a regex anchored at the end of pL. With words ケース and 同一ケース under one
            ' sign, the part before is 同一, which matches prifixok, so the longer entry is
            ' diverted. With 上ケース the prefix fails and the current entry gets ▼.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "if(match(pL ,pS ""$"")){")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + "if(match(substr(pL,1,RSTART-1)," +
                                      "prifixok)){")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "pL == FugoTango[2] ? " +
                         "outbuf[x,1] = ""▼"" " + ":outbuf[x-1,1] = ""▼"";")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + "}else {#error")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "outbuf[x] = ""▼"" outbuf[x];")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + "}")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "}else{")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + "outbuf[x] = ""●"" outbuf[x];")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + vbTab + "}")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab +
            "}")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab)
            ' Remembering the last kept entry lets the next iteration compare against it.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "oldfugo=FugoTango[1]; oldword=FugoTango[2];")
            p.StandardInput.WriteLine(vbTab + vbTab + "}")
            p.StandardInput.WriteLine("### output style 1")
            ' ppp counts entries diverted to the prefix list; the figure section later reuses it
            ' as a heading string.
            p.StandardInput.WriteLine(" " + vbTab + "ppp=0;")
            p.StandardInput.WriteLine(vbTab + "print ""\n======== style 1 ==========\n""")
            p.StandardInput.WriteLine(vbTab + " printf  ""【符号の説明】\n""")
            p.StandardInput.WriteLine(vbTab + vbTab + "for (x=1 ; x<=numword ; x++ ){")

            ' outbuf[x,1] is a separate element keyed by x and SUBSEP, set only by the prefix
            ' check; such entries are held back and listed after style 2.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "if(outbuf[x,1] == ""▼"") prifixdb[++ppp] = outbuf[x];")

            ' else 区切りなし
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "else print outbuf[x];")

            p.StandardInput.WriteLine(vbTab + vbTab + "}")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("### output style 2")
            p.StandardInput.WriteLine(vbTab + "print ""\n\n======== style 2 ==========\n""")
            p.StandardInput.WriteLine(vbTab + " printf  ""【符号の説明】\n""")
            p.StandardInput.WriteLine(vbTab + vbTab + "for (x=1 ; x<=numword ; x++ ){")

            ' fugo全区切り全角スペース

            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "x==1 ? kugiri=""　"" : kugiri=""、"";")
            ' Entries diverted to the prefix list are left out here too.
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "if(outbuf[x,1] != ""▼"") ")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + " printf kugiri outbuf[x];")
            p.StandardInput.WriteLine(vbTab + vbTab + "}")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab +
                                      "print ""。"";")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "")
            p.StandardInput.WriteLine("###")
            ' The list and the prifixok pattern in force are printed only when at least one entry
            ' was diverted.
            p.StandardInput.WriteLine(vbTab + "if(ppp>0){")
            p.StandardInput.WriteLine(vbTab + vbTab + "print ""\n##########　許容接頭辞除外リスト　##############""")
            p.StandardInput.WriteLine(vbTab + vbTab + "print ""許容接頭辞: "" prifixok ""\n"";")
            p.StandardInput.WriteLine(vbTab + vbTab + "for(x=1;x<=ppp;x++)")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "print prifixdb[x];")
            p.StandardInput.WriteLine(vbTab + "}")
            p.StandardInput.WriteLine("###### ZUMEN ########")
            p.StandardInput.WriteLine("           i=1;")
            ' Each zumei key begins with its figure id, so RLENGTH from the match at its start is
            ' also where the id ends; a space is inserted there.
            p.StandardInput.WriteLine("        for( x in zumei){")
            p.StandardInput.WriteLine("           match(x,/図[０-９]+[Ａ-Ｚａ-ｚ]*/);")
            p.StandardInput.WriteLine("        " + vbTab + "x=substr(x,1,RLENGTH) "" "" substr(x,RLENGTH+1);")
            p.StandardInput.WriteLine("           match(x,/[０-９0-9]+/);")
            ' The first 図 becomes 図 plus 20-RLENGTH spaces, the same width trick as for signs, so
            ' 図２ sorts before 図１０. The spaces are removed again before printing.
            p.StandardInput.WriteLine(" " + vbTab + "     " + vbTab + "zusp = ""図"" substr(padspace,1,20-RLENGTH);")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "sub(""図"",zusp,x);")
            p.StandardInput.WriteLine("#print 20-RLENGTH,x;")
            p.StandardInput.WriteLine("                buf1[i++]=x;")
            p.StandardInput.WriteLine("        }")
            ' After the loop i is one past the last index, so --i gives the count; with no figure
            ' sentences it is 0, qsort returns at once and only the heading is printed.
            p.StandardInput.WriteLine("        qsort(buf1,1,--i);")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine(vbTab + vbTab + "print ""\n============================\n【図面の簡単な説明】""")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("        ")
            p.StandardInput.WriteLine("        for(j=1;j<= i; j++){")
            ' Removes every ASCII space, both the padding and any inside the sentence.
            p.StandardInput.WriteLine("        " + vbTab + vbTab + "gsub(/ +/,"""",buf1[j]);")
            p.StandardInput.WriteLine(
                "                match(buf1[j],/図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*/);")
            p.StandardInput.WriteLine("                ppp = ""　　【"" substr(buf1[j],RSTART,RLENGTH) ""】"" ;")
            ' tmpbuf ends at the first 。. Without one, the computed length is negative, substr
            ' gives an empty string and that figure is not printed.
            p.StandardInput.WriteLine("                pos = index(buf1[j],""。"")       ")
            ' tmpbuf starts right after the figure id and runs to the first 。.
            p.StandardInput.WriteLine("                tmpbuf=substr(buf1[j],RSTART+RLENGTH,pos-RSTART-RLENGTH+1);")
            ' Rewrites 本実施例の and similar phrasings into the 本発明の一… forms, so the checks below see
            ' one wording.
            p.StandardInput.WriteLine("                gsub(/本実施例(の|に係る)/,""本発明の一実施例に係る""," +
                                      "tmpbuf); ")
            p.StandardInput.WriteLine("                gsub(/本実施の形態(の|に係る)/,""本発明の一実施の形態に係る""," +
                                      "tmpbuf); ")
            p.StandardInput.WriteLine("                gsub(/本実施形態(の|に係る)/,""本発明の一実施形態に係る""," +
                                      "tmpbuf); ")
            p.StandardInput.WriteLine("                gsub(/^図[０-９]+[Ａ-Ｚａ-ｚ０-９－]*は、*/,""""," +
                                      "tmpbuf); ")
            ' head depends on the sentence. If it already says 本発明, head is a full-width space. If
            ' it mentions an embodiment, head adds 本発明の. If it only contains 図, head adds
            ' 本発明の一実施形態に係る. Otherwise head is a plain space.
            p.StandardInput.WriteLine("              if(match(tmpbuf,/本発明/)){")
            p.StandardInput.WriteLine(
                vbTab + vbTab + vbTab + vbTab + "head=""　"";")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "  }else if(match(tmpbuf,/実施[例の形態]+/)){")
            p.StandardInput.WriteLine(
                vbTab + vbTab + vbTab + vbTab + "head=""　本発明の"";")
            p.StandardInput.WriteLine(vbTab + vbTab + vbTab + "  }else{")
            p.StandardInput.WriteLine(
                vbTab + vbTab + vbTab + "  " + vbTab + "if(match(tmpbuf,/図/))")
            p.StandardInput.WriteLine(
                vbTab + vbTab + vbTab + vbTab + vbTab + "head=""　本発明の一実施形態に係る"";")
            p.StandardInput.WriteLine(
                vbTab + vbTab + vbTab + vbTab + "else head=""　"";")
            p.StandardInput.WriteLine(
                vbTab + vbTab + vbTab + "  }")
            p.StandardInput.WriteLine("#      " + vbTab + vbTab + "  gsub(/^(は、|[はに])/,""　"",tmpbuf);            ")
            p.StandardInput.WriteLine(
                "#      " + vbTab + vbTab + "  if(gsub(/^.*(は、|[はに])/,""　"",tmpbuf)>0)             ")
            ' Replaces the text up to the first は、, は, に or 、 with head; the line is printed only
            ' when this succeeds, so a sentence with none of those markers is left out.
            p.StandardInput.WriteLine(
                "      " + vbTab + vbTab + "  if(gsub(/^[^は、]*(は、|[はに、])/,head,tmpbuf)>0)             ")
            ' Prints the heading followed by at most 160 characters of the rewritten sentence.
            p.StandardInput.WriteLine(
                vbTab + "                print ppp = ppp  substr(tmpbuf,1,160);")
            p.StandardInput.WriteLine("        }")
            p.StandardInput.WriteLine("#####################")
            '########################################################
            p.StandardInput.WriteLine("}")
            p.StandardInput.WriteLine("")
            p.StandardInput.WriteLine("")
            ' Quicksort with a random pivot moved to l; elements strictly longer than the pivot go
            ' to its left, giving descending length, with no fixed order among equal lengths.
            p.StandardInput.WriteLine("function lengqsort(A,l,r,    i,last){")
            p.StandardInput.WriteLine("        if(l >= r) ")
            p.StandardInput.WriteLine("                return")
            p.StandardInput.WriteLine("        swap(A,l,l+int((r-l+1)*rand()))")
            p.StandardInput.WriteLine("        last=l")
            p.StandardInput.WriteLine("        for(i=l+1;i<=r;i++)")
            p.StandardInput.WriteLine("                if( length(A[i]) > " +
                                      "length(A[l]) ) ")
            p.StandardInput.WriteLine("                        swap(A,++last,i)")
            p.StandardInput.WriteLine("        swap(A,l,last)")
            p.StandardInput.WriteLine("        lengqsort(A,l,last-1)")
            p.StandardInput.WriteLine("        lengqsort(A,last+1,r)")
            p.StandardInput.WriteLine("}")
            p.StandardInput.WriteLine("")

            ' Same scheme, ascending by awk's < comparison, which is a string comparison for these
            ' text entries.
            p.StandardInput.WriteLine("function qsort(A,l,r,    i,last){")
            p.StandardInput.WriteLine("        if(l >= r) ")
            p.StandardInput.WriteLine("                return")
            p.StandardInput.WriteLine("        swap(A,l,l+int((r-l+1)*rand()))")
            p.StandardInput.WriteLine("        last=l")
            p.StandardInput.WriteLine("        for(i=l+1;i<=r;i++)")
            p.StandardInput.WriteLine("                if( A[i] < A[l] ) ")
            p.StandardInput.WriteLine("                        swap(A,++last,i)")
            p.StandardInput.WriteLine("        swap(A,l,last)")
            p.StandardInput.WriteLine("        qsort(A,l,last-1)")
            p.StandardInput.WriteLine("        qsort(A,last+1,r)")
            p.StandardInput.WriteLine("}")
            p.StandardInput.WriteLine(
                                      "                ")
            '########################################################
            p.StandardInput.WriteLine("")
            ' Builds "ンンン" followed by seven random picks from the 35-character kana array,
            ' retrying until the result is not already in KABC, so every placeholder is distinct.
            p.StandardInput.WriteLine("function randstr(n,    str,i){")
            p.StandardInput.WriteLine("    do{")
            p.StandardInput.WriteLine("          str = ""ンンン""; i=7;")
            p.StandardInput.WriteLine("          while(i--)")
            p.StandardInput.WriteLine("           str = str kana[int(n*rand())+1];")
            p.StandardInput.WriteLine("")
            ' KABC is global, so the set of used placeholders persists across calls.
            p.StandardInput.WriteLine("   }while( str in KABC);")
            p.StandardInput.WriteLine("      KABC[str]; ### static")
            p.StandardInput.WriteLine("      return str;")
            p.StandardInput.WriteLine("}")
            p.StandardInput.WriteLine("                ")
            ' Extra parameters after the real ones act as locals in awk, so t does not leak into
            ' global state.
            p.StandardInput.WriteLine("function swap(A,i,j,    t){")
            p.StandardInput.WriteLine("        t=A[i];A[i] = A[j];" +
                                      " A[j] = t")
            p.StandardInput.WriteLine("}")
            p.StandardInput.WriteLine("")


            p.StandardInput.WriteLine("#-------------------------------------------------")

            ' Closing the pipe ends mawk's program text, and mawk only runs once it has read it
            ' all, so Close must come before WaitForExit or both would wait forever.
            p.StandardInput.Close()
            ' Waits for mawk to finish with the temp file before it is deleted below.
            p.WaitForExit()

        Catch ex As Exception
            ' ファイルが存在しない場合など 
            Console.WriteLine(ex.Message)
            ' Goes to the error stream after the exception message, naming this executable and the
            ' required awk.
            Console.Error.WriteLine(filename + "の実行には　" + awk + "　が必要です。")
            Console.Error.WriteLine(awk + mawkver + " expected for" +
                                    " this EXE.")

        End Try

        ' 一時ファイルを削除 
        If Console.IsInputRedirected Then
            ' Uses the same IsInputRedirected test that created the file, so path is set whenever
            ' this runs.
            My.Computer.FileSystem.DeleteFile(path)
        End If



    End Sub

End Class
