Namespace Old
Partial Public Module ComUpdate

    Public Enum CheckUpdateResult
        [Error] = -1
        None = 0
        Update = 1
    End Enum

    ''' <summary>
    ''' バージョン2.7.0.4への更新
    ''' </summary>
    ''' <param name="ma"></param>
    ''' <remarks></remarks>
    Private Sub updateFor2_7_0_4Sub(ByVal ma As MDBAssist)
        ' Statements are collected here and executed only after both readers have finished, so no
        ' UPDATE runs while a reader is still being read.
        Dim sql_list As New List(Of String)
        Dim sql As String = ""

        ' Finds payments whose customer differs from a billing linked to them through
        ' T_SEIKYU_NYUKIN. A payment linked to billings of several customers gets one UPDATE per
        ' link, and the last one executed wins.
        sql = "SELECT n.NYUKIN_ID, s.CUSTOMER_ID FROM T_NYUKIN n,T_SEIKYU s,T_SEIKYU_NYUKIN t"
        sql += " WHERE n.NYUKIN_ID = t.NYUKIN_ID"
        sql += " AND   s.SEIKYU_ID = t.SEIKYU_ID"
        sql += " AND   n.CUSTOMER_ID <> s.CUSTOMER_ID"

        Dim nyukin_id As Long
        ma.ExecuteReader(sql)
        Do While ma.Read()
            nyukin_id = CLng(ma("NYUKIN_ID", -1))
            Dim customer_id As Long = CLng(ma("CUSTOMER_ID", -1))

            sql = ""
            sql += "UPDATE T_NYUKIN SET"
            sql += " [CUSTOMER_ID] = " & customer_id.ToString
            sql += " WHERE [NYUKIN_ID] = " & nyukin_id.ToString & ";"

            sql_list.Add(sql)
        Loop

        sql = "SELECT n.NYUKIN_ID, s.CUSTOMER_NAME FROM T_NYUKIN n,T_SEIKYU s,T_SEIKYU_NYUKIN t"
        sql += " WHERE n.NYUKIN_ID = t.NYUKIN_ID"
        sql += " AND   s.SEIKYU_ID = t.SEIKYU_ID"
        ' Payments with no name are included, since comparing against NULL alone would never
        ' match.
        sql += " AND  ((n.CUSTOMER_NAME IS NULL) or (s.CUSTOMER_NAME <> n.CUSTOMER_NAME))"

        ma.ExecuteReader(sql)
        Do While ma.Read()
            nyukin_id = CLng(ma("NYUKIN_ID", -1))

            Dim customer_name As String = CStr(ma("CUSTOMER_NAME", ""))

            sql = ""
            sql += "UPDATE T_NYUKIN SET"
            ' Single quotes are doubled so that a name containing an apostrophe stays inside the
            ' string literal.
            sql += " [CUSTOMER_NAME] = '" & Replace(customer_name, "'", "''") & "'"
            sql += " WHERE [NYUKIN_ID] = " & nyukin_id.ToString & ";"

            sql_list.Add(sql)
        Loop

        For Each sql In sql_list
            ma.ExecuteNonQuery(sql, True, False)
        Next

        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.7.0.4';"
        ma.ExecuteNonQuery(sql, True, False)

    End Sub

    ''' <summary>
    ''' データベースのバージョンを2.7.0.5にする。
    ''' 消費税率表への更新。
    ''' </summary>
    ''' <param name="dest_name"></param>
    ''' <remarks></remarks>
    Private Sub updateFor2_7_0_5(ByVal dest_name As String)

        ShowCautionMessage()

        Try
            Using ma As New MDBAssist( _
                    dest_name, _
                    "", _
                    "Admin", _
                    MySetting.DataBasePassword, _
                    MDBAssist.OpenMode.ShareExclusive)

                updateFor2_7_0_5Sub(ma)

                ' Reached only when the Sub returned normally; an exception skips this Commit.
                ma.Commit()

            End Using
        Catch ex As Exception
            ' The message is filled with a line break and the version code, so it names the step
            ' that failed.
            Dim msg As String = String.Format(ERROR_MSG, vbCrLf, "2070005")
            MsgBox(msg, MsgBoxStyle.Information, TITLE)
            DeleteTemp(dest_name)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' バージョン2.7.0.5への更新
    ''' </summary>
    ''' <param name="ma"></param>
    ''' <remarks></remarks>
    Private Sub updateFor2_7_0_5Sub(ByVal ma As MDBAssist)
        Dim sql_list As New List(Of String)
        Dim sql As String = ""

        Try

            ' If a rate row dated 2014/04/01 already exists, the insert is skipped but the version
            ' is still stamped, so rerunning this step adds no second row.
            sql = "SELECT * FROM M_TAX WHERE TAX_DATE = #2014/04/01#"
            ma.ExecuteReader(sql)
            If ma.Read() = True Then
                Exit Try
            End If

            ' The new row takes the next id after the highest TAX_ID and copies TAX_ROUND from
            ' that same row; with existing ids 1 and 2, the new TAX_ID is 3.
            Dim lastTaxId As Long = CLng(ma.ExecuteScalar("TAX_ID", "M_TAX", "", "TAX_ID DESC", 0))
            Dim taxId As Long
            Dim lastTaxRound As Long = CLng(ma.ExecuteScalar("TAX_ROUND", "M_TAX", "", "TAX_ID DESC", 0))

            taxId = lastTaxId + 1

            sql = ""
            sql += " INSERT INTO M_TAX"
            sql += " ([TAX_ID], [TAX_DATE], [TAX_VALUE], [LST_ADD_DATE], [LST_UPD_DATE], [TAX_ROUND]) "
            sql += " VALUES (" & taxId
            sql += ", #2014/04/01#"
            sql += ", 8"
            ' The custom format wraps today's date in # characters to make a date literal, and the
            ' time of day is dropped.
            sql += ", " & Now.ToString("#yyyy/MM/dd#")
            sql += ", " & Now.ToString("#yyyy/MM/dd#")
            sql += ", " & lastTaxRound
            sql += ");"

            sql_list.Add(sql)

        Catch

            Throw

        End Try

        ' If anything in the Try throws, the error goes up to updateFor2_7_0_5 and the version is
        ' not stamped.
        For Each sql In sql_list
            ma.ExecuteNonQuery(sql, True, False)
        Next

        sql = "UPDATE M_INFO SET DATABASE_VERSION = '2.7.0.5';"
        ma.ExecuteNonQuery(sql, True, False)

    End Sub

End Module
End Namespace
