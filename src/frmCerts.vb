''' <summary>
''' Callers put the certificate list in strCerts before showing the form and read the chosen entry
''' back from it after DialogResult OK.
''' </summary>
Friend Class frmCerts
    ''' <summary>
    ''' Shared, so one value serves every instance: it holds the certificate list before loading and
    ''' the chosen entry after selection.
    ''' </summary>
    Public Shared strCerts As String
    ''' <summary>
    ''' Reads and writes the same shared strCerts field.
    ''' </summary>
    Public Shared Property StrReturn() As String
        Get
            Try
                Return strCerts
            Catch
            End Try
        End Get
        Set(ByVal value As String)
            Try
                strCerts = value
            Catch
            End Try
        End Set
    End Property


    Private Sub frmCerts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim listCert() As String

        ' Entries are separated by line feeds. A string with none is treated as a single entry and
        ' gets a "CN=" prefix.
        If InStr(strCerts, vbLf) > 0 Then
            listCert = Split(strCerts, vbLf)
        Else
            ReDim listCert(0)
            listCert(0) = "CN=" & strCerts
        End If


        lsvCerts.Columns.Add("value", 1)


        lsvCerts.LabelWrap = True
        lsvCerts.View = View.Details
        lsvCerts.Update()

        For Each s As String In listCert
            If s <> "" Then

                lsvCerts.Items.Insert(lsvCerts.Items.Count, "", 0)
                ' The raw entry is kept in sub-item 1, which the selection handler returns.
                lsvCerts.Items(lsvCerts.Items.Count - 1).SubItems.Add(s & "")
                ' For example "PJ=aRZ=bDV=cNS=d" becomes "a| b| Válido até: c| Serial: d", which
                ' splits into four parts.
                s = s.Replace("PJ=", "").Replace("RZ=", "| ").Replace("DV=", "| Válido até: ").Replace("NS=", "| Serial: ")
                Dim arr() As String
                arr = s.Split("|"c)
                Dim strArr As String
                strArr = ""
                lsvCerts.ShowItemToolTips = True


                For Each si As String In arr
                    strArr = strArr & "   " & si
                Next

                ' With more than two parts, only the first two are displayed, e.g. "   a  b". The
                ' tooltip still shows every part.
                If arr.Length > 2 Then
                    strArr = "   " & arr(0) & " " & arr(1) & ""
                End If

                lsvCerts.Items(lsvCerts.Items.Count - 1).ToolTipText = (s.Replace("|", " ")).PadRight(90, " ") & ""

                lsvCerts.Items(lsvCerts.Items.Count - 1).SubItems(0).Text = strArr & ""
            End If
        Next

        lsvCerts.Columns.Item(1).Width = 1
        lsvCerts.Update()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub


    Private Sub lsvCerts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvCerts.SelectedIndexChanged

        ' The first selection returns that item's raw entry and closes the form with OK.
        strCerts = lsvCerts.SelectedItems(0).SubItems(1).Text & ""

        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

End Class
