Imports System.IO
Imports System.Text


Namespace DataCheck
''' <summary>
''' Writes the values already gathered in m_DCheckData to a text file the user chooses.
''' </summary>
Public Class FileClass

    ''' <summary>
    ''' Writes the report in a fixed order: system fields, hard disks, installed software, both
    ''' application lists, processes, then printer and fonts. Every value comes straight from
    ''' m_DCheckData, so that data must be filled before this is called.
    ''' </summary>
    Public Sub FileTextAct_Save()

        Dim FileText As String = ""
        ' The one counter i is shared by every list loop, and each loop starts it again at 0.
        Dim i As Integer


        ' The dialog supplies both the destination path and, through OpenFile, the stream that is
        ' written; the settings below only shape what the user sees and may pick.
        Dim myFile As New SaveFileDialog()
        myFile.FileName = "データしゅっとく.txt"
        myFile.InitialDirectory = "デスクトップ"
        myFile.Filter = "Textファイル(*.txt)|*.txt"
        myFile.FilterIndex = 2
        myFile.Title = "保存先を選択してください"
        myFile.RestoreDirectory = True
        ' FileOk イベントの代わり
        myFile.OverwritePrompt = True
        ' With CheckPathExists set, the dialog itself rejects a path whose folder doesn't exist,
        ' so OK is never returned for one.
        myFile.CheckPathExists = True


        ' Nothing is written when the dialog is cancelled.
        If myFile.ShowDialog() = DialogResult.OK Then

            ' OpenFile opens the chosen file for writing, creating it or emptying an existing one,
            ' so overwriting is settled by the OverwritePrompt confirmation above.
            Dim writeStream As System.IO.Stream = myFile.OpenFile

            ' When no stream comes back, the method ends without writing anything and without
            ' showing the completion message.
            If Not (writeStream Is Nothing) Then

                ' An encoding from GetEncoding("utf-8") writes a byte-order mark at the start of
                ' the file.
                Dim sw As New System.IO.StreamWriter(writeStream, System.Text.Encoding.GetEncoding("utf-8"))

                sw.WriteLine("-----------------------------------------------------------------")
                sw.WriteLine("-                        システム                               -")
                sw.WriteLine("-----------------------------------------------------------------")
                ' Full-width spaces pad the labels so the colons line up.
                sw.WriteLine("　ホスト名　　　　　：" + m_DCheckData.HostNameText)
                ' As with every labelled field, a value that is Nothing leaves only the label on
                ' its line, because VB string concatenation treats Nothing as an empty string.
                sw.WriteLine("　プライベートIP　　：" + m_DCheckData.IPAdressText)
                sw.WriteLine("　グローバルIP　　　：" + m_DCheckData.GlobalIPAdressText)
                sw.WriteLine("　BIOS　　 　　　　 ：" + m_DCheckData.BIOSText)
                ' A label with no colon opens a group, and its sub-items are indented by one more
                ' full-width space than top-level fields.
                sw.WriteLine("　マザーボード")
                sw.WriteLine("　　製造元　　 　 　：" + m_DCheckData.Mother1Text)
                sw.WriteLine("　　製品名　　 　 　：" + m_DCheckData.Mother2Text)
                sw.WriteLine("　モニタ")
                sw.WriteLine("　　モニタ名 　 　　：" + m_DCheckData.Monitor1Text)
                sw.WriteLine("　　解像度　　　　　：" + m_DCheckData.Monitor2Text)
                sw.WriteLine("　OS")
                sw.WriteLine("　　OS名　　 　 　　：" + m_DCheckData.OS1Text)
                sw.WriteLine("　　サービスパック　：" + m_DCheckData.OS2Text)
                sw.WriteLine("　　ビット　　　　　：" + m_DCheckData.OS3Text)
                sw.WriteLine("　CPU　　 　　　　　：" + m_DCheckData.CPUText)
                sw.WriteLine("　メモリ　 　　　　 ：" + m_DCheckData.MemoryText)
                sw.WriteLine("　DirectX　 　　　　：" + m_DCheckData.DirectXText)
                sw.WriteLine("　グラフィックボード")
                sw.WriteLine("　　コントローラ名　：" + m_DCheckData.Graphic1Text)
                sw.WriteLine("　　解像度と色数　　：" + m_DCheckData.Graphic2Text)
                sw.WriteLine("　サウンドカード　　：" + m_DCheckData.SOUNDText)
                sw.WriteLine("　ハードディスク")

                ' Each list is read at indexes 0 to 500, so it must hold at least 501 entries.
                ' Empty strings, and also Nothing, which VB compares equal to "", mark unused
                ' slots and are skipped.
                For i = 0 To 501 - 1

                    ' The run of spaces before each disk entry pushes it past the label column, so
                    ' entries sit under the values above rather than under the labels.
                    If m_DCheckData.HDDList(i) <> "" Then sw.WriteLine("　                  　" + m_DCheckData.HDDList(i))

                Next


                ' A blank line ends each section before the next framed heading.
                sw.WriteLine("")
                sw.WriteLine("-----------------------------------------------------------------")
                sw.WriteLine("-             　　　インストールソフト                          -")
                sw.WriteLine("-----------------------------------------------------------------")

                For i = 0 To 501 - 1

                    If m_DCheckData.InstallList(i) <> "" Then sw.WriteLine("　" + m_DCheckData.InstallList(i))

                Next


                sw.WriteLine("")
                sw.WriteLine("-----------------------------------------------------------------")
                sw.WriteLine("-             　　　 アプリケーション                           -")
                sw.WriteLine("-----------------------------------------------------------------")

                For i = 0 To 501 - 1

                    ' Software, application and process entries get a single full-width space of
                    ' indent, while fonts below get two because they sit under the font group
                    ' label.
                    If m_DCheckData.ApplicationList1(i) <> "" Then sw.WriteLine("　" + m_DCheckData.ApplicationList1(i))

                Next



                ' Both application lists go under the one heading, list 1 first.
                For i = 0 To 501 - 1

                    If m_DCheckData.ApplicationList2(i) <> "" Then sw.WriteLine("　" + m_DCheckData.ApplicationList2(i))
                Next


                sw.WriteLine("")
                sw.WriteLine("-----------------------------------------------------------------")
                sw.WriteLine("-             　　　     プロセス                               -")
                sw.WriteLine("-----------------------------------------------------------------")

                For i = 0 To 501 - 1

                    If m_DCheckData.ProcessList(i) <> "" Then sw.WriteLine("　" + m_DCheckData.ProcessList(i))
                Next


                sw.WriteLine("")
                sw.WriteLine("-----------------------------------------------------------------")
                sw.WriteLine("-             　　　 プリンタ＆フォント                         -")
                sw.WriteLine("-----------------------------------------------------------------")
                ' The printer is a single labelled value, but fonts follow as a list under their
                ' own group label.
                sw.WriteLine("　プリンタ　　　　　：" + m_DCheckData.PrinterText)
                sw.WriteLine("　フォント")

                For i = 0 To 501 - 1

                    If m_DCheckData.FontList(i) <> "" Then sw.WriteLine("　　" + m_DCheckData.FontList(i))
                Next

                '書き込みに使用した StreamWriter を閉じる
                sw.Close()

                '書き込みに使用した Stream を閉じる
                writeStream.Close()

                ' The message appears only after both the writer and the stream are closed, so
                ' buffered text has already been written to the file; Chr(13) breaks the message
                ' into two lines.
                MessageBox.Show("テキストファイルへの保存が完了しました" + Chr(13) + "ご確認ください", "出力完了")

            End If

        End If

    End Sub


End Class
End Namespace
