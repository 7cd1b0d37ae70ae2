Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Net
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser's part against the running site: signs in through the stand-in, opens the page and posts
''' its form back with the fields the page rendered (as a browser would, without disabled ones).
''' </summary>
Public Class PageSession

    ''' <summary>
    ''' The placeholders are {0} patient number, {1} admission number, {2} admit date as dd/MM/yyyy
    ''' and {3} doctor code.
    ''' </summary>
    Public Const WardPage As String = "/src/NS_IssuetoPatientDup.aspx?Pt_No={0}&IpNo={1}&AdmitDate={2}&DoCode={3}"
    Public Const MenuPage As String = "/src/NS_IssuetoPatientDup.aspx?MenuFrom=MM"
    ''' <summary>
    ''' The SITE_URL environment variable overrides the local default address.
    ''' </summary>
    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' The container carries the sign-in session cookie from one request to the next. Each
    ''' PageSession has its own, so two sessions are two separate users.
    ''' </summary>
    Private ReadOnly _cookies As New CookieContainer
    ''' <summary>
    ''' This is the path and query of the last response after any redirects. Post always sends back
    ''' to it, as a browser posts a form to the page that rendered it.
    ''' </summary>
    Private _path As String

    ''' <summary>
    ''' The body of the last response. Text, Named, Rendered and IsDisabled all search this string.
    ''' </summary>
    Public Property Html As String
    ''' <summary>The fields the next post sends; changes made here go with it.</summary>
    Public Property Form As New NameValueCollection

    ''' <summary>The address the page sent this new session to before it was signed in.</summary>
    Public ReadOnly Property SentTo As String

    ''' <summary>Opens the page in a new session, which sends it to the sign-in stand-in first.</summary>
    Public Sub New(ByVal path As String, Optional ByVal outlet As String = "OU1", Optional ByVal user As String = "NURSE1")
        Open(path)
        SentTo = _path
        Form("HoCode") = "H01" : Form("OutletCode") = outlet : Form("UserCode") = user : Form("UserName") = "Test Nurse"
        Post("SignInButton")
    End Sub

    Public Shared Function Ward(ByVal patient As Integer, Optional ByVal outlet As String = "OU1", Optional ByVal user As String = "NURSE1",
                                Optional ByVal query As String = "") As PageSession
        ' The admission number is "IP00000" followed by the patient number, so 2 gives IP000002.
        ' The admit date comes back as DD/MM/YYYY, the form WardPage expects. Rows(0) throws when
        ' no such admission exists.
        Dim admission As DataRow = SiteTable("SELECT pt_no, to_char(admitdate, 'DD/MM/YYYY') AS admitted, do_code FROM admission WHERE ip_no = @p0",
                                             "IP00000" & patient).Rows(0)
        ' The query is appended after formatting, so it has to start with "&" to add parameters.
        Return New PageSession(String.Format(WardPage, admission("pt_no"), "IP00000" & patient, admission("admitted"), admission("do_code")) & query, outlet, user)
    End Function

    Public ReadOnly Property Path As String
        Get
            Return _path
        End Get
    End Property

    Public Sub Open(ByVal path As String)
        ' A Nothing body makes Send issue a GET.
        Send(path, Nothing)
    End Sub

    ''' <summary>Posts the form: a button's name (a submit), or with isEvent the control that raises the event.</summary>
    Public Sub Post(ByVal control As String, Optional ByVal isEvent As Boolean = False)
        ' Button and event fields go into a copy, so Form itself holds only the rendered fields
        ' and the caller's changes.
        Dim data As New NameValueCollection(Form)
        If isEvent Then
            ' An ASP.NET postback names the control raising the event in __EVENTTARGET instead of
            ' posting a button field.
            data("__EVENTTARGET") = control
        ElseIf Rendered(control, "type") = "image" Then
            ' An image button posts the click coordinates as name.x and name.y rather than
            ' name=value. The input's rendered type decides which form is used.
            data(control & ".x") = "1" : data(control & ".y") = "1"
        Else
            ' A plain submit button only has to be present, so any value such as "x" works.
            data(control) = "x"
        End If
        ' Only the values are URL-encoded. Keys go out as the page rendered them.
        Send(_path, String.Join("&", data.AllKeys.Select(Function(k) k & "=" & WebUtility.UrlEncode(data(k)))))
    End Sub

    Private Sub Send(ByVal path As String, ByVal body As String)
        Dim request As HttpWebRequest = CType(WebRequest.Create(Site & path), HttpWebRequest)
        request.CookieContainer = _cookies
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New IO.StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        ' GetResponse throws on an error status, so a server error fails the calling test.
        ' ResponseUri is the address after any redirects.
        Using response As WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
            Html = reader.ReadToEnd()
            _path = response.ResponseUri.PathAndQuery
        End Using
        ' Form is replaced on every response, so values set before a request do not survive it
        ' unless the page renders them again.
        ReadForm()
    End Sub

    Private Sub ReadForm()
        Form = New NameValueCollection
        For Each input As Match In Regex.Matches(Html, "<input([^>]*)>")
            Dim attributes As String = input.Groups(1).Value
            Dim name As String = Attribute(attributes, "name")
            ' An input without a type attribute counts as a text box, as browsers treat it.
            Dim type As String = If(Attribute(attributes, "type"), "text").ToLower()
            ' Inputs with no name, disabled inputs and buttons are skipped, as a browser would not
            ' post them. Post adds only the one button that was clicked.
            If name Is Nothing OrElse Regex.IsMatch(attributes, "\sdisabled") OrElse {"submit", "button", "image"}.Contains(type) Then Continue For
            If type = "checkbox" Then
                ' An unchecked box is left out entirely. A checked one posts "on" whatever its
                ' value attribute says.
                If Regex.IsMatch(attributes, "\schecked") Then Form(name) = "on"
            Else
                ' A missing value attribute posts as an empty string.
                Form(name) = If(Attribute(attributes, "value"), "")
            End If
        Next
        For Each selectBox As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' The selected option is found only when the attributes come in this exact order.
            ' Otherwise the first option with a value is used, as a browser submits it. With no
            ' options at all, the field posts empty.
            Dim chosen As Match = Regex.Match(selectBox.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success Then chosen = Regex.Match(selectBox.Groups(2).Value, "<option[^>]*value=""([^""]*)""")
            Form(selectBox.Groups(1).Value) = chosen.Groups(1).Value
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' Textarea content is entity-decoded, the way a browser posts the text it shows.
            Form(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
    End Sub

    Private Shared Function Attribute(ByVal attributes As String, ByVal name As String) As String
        ' The attribute needs leading whitespace and a double-quoted value, so "name" does not
        ' match inside "data-name". It returns Nothing when the attribute is absent, which differs
        ' from an empty value.
        Dim found As Match = Regex.Match(attributes, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The name of the last field whose name ends with $suffix (the entry row is the repeater's last).</summary>
    Public Function Named(ByVal suffix As String) As String
        ' Last() throws when no field ends with the suffix. Matching is case-sensitive, so
        ' "TxtQty" and "txtQty" are different suffixes.
        Return Regex.Matches(Html, "name=""([^""]*\$" & suffix & ")""").Cast(Of Match)().Last().Groups(1).Value
    End Function

    ''' <summary>The names of all fields ending with $suffix, in page order.</summary>
    Public Function AllNamed(ByVal suffix As String) As List(Of String)
        ' It returns an empty list when nothing matches. The save test relies on that to see that
        ' the grid rows are gone.
        Return Regex.Matches(Html, "name=""([^""]*\$" & suffix & ")""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''' <summary>The value (or another attribute) the page rendered in the named input.</summary>
    Public Function Rendered(ByVal name As String, Optional ByVal attributeName As String = "value") As String
        ' When no input has that name, the group is empty and Attribute returns Nothing.
        Return Attribute(Regex.Match(Html, "<input([^>]*name=""" & Regex.Escape(name) & """[^>]*)>").Groups(1).Value, attributeName)
    End Function

    ''' <summary>The text inside the element with this id.</summary>
    Public Function Text(ByVal id As String) As String
        ' The match ends at the first closing tag after the id, so only text before a nested
        ' element's end is taken. Inner tags are removed, then entities decoded and the result
        ' trimmed. A missing id gives Nothing.
        Dim found As Match = Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</", RegexOptions.Singleline)
        Return If(found.Success, WebUtility.HtmlDecode(Regex.Replace(found.Groups(1).Value, "<[^>]*>", "")).Trim(), Nothing)
    End Function

    ''' <summary>Whether the named input is rendered disabled.</summary>
    Public Function IsDisabled(ByVal name As String) As Boolean
        ' The disabled attribute has to appear inside the same input tag after its name.
        Return Regex.IsMatch(Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*\sdisabled")
    End Function

    ''' <summary>The entry row's part of the client script: a medicine picked from the look-up.</summary>
    Public Sub PickMedicine(ByVal itCode As String)
        ' Quantity on hand is summed over every batch of the medicine at OU1, and coalesce gives 0
        ' when it has no stock rows. Rows(0) throws for an unknown code.
        Dim medicine As DataRow = SiteTable("SELECT m.itc_desc, m.itc_breakable, m.itn_breakqty, coalesce(sum(s.itn_qty), 0) AS qoh FROM medicine m " &
                                            "LEFT JOIN stock s ON s.it_code = m.it_code AND s.ou_code = 'OU1' WHERE m.it_code = @p0 GROUP BY m.it_code", itCode).Rows(0)
        ' These are the entry row's hidden fields that the look-up script fills in the browser.
        ' They must be set after the latest post, because every post rebuilds Form.
        Form(Named("txtMedName")) = medicine("itc_desc").ToString()
        Form(Named("hidMedCode")) = itCode
        Form(Named("hidStockable")) = "Y" : Form(Named("hidBatchRqd")) = "Y"
        Form(Named("hidQoh")) = medicine("qoh").ToString()
        Form(Named("hidbreakable")) = medicine("itc_breakable").ToString()
        Form(Named("hidbreakableQty")) = medicine("itn_breakqty").ToString()
        Form("hidITCODE") = itCode
        ' This post carries the picked medicine to the server, so the page re-renders the entry
        ' row for it.
        Post("btnCopayDummy")
    End Sub

    ''' <summary>A quantity typed in the entry row (btndummy), then the batches' discount, tax and cess and the row's totals as DiscountCalculation fills them.</summary>
    Public Sub TypeQuantity(ByVal qty As String, Optional ByVal loose As String = Nothing, Optional ByVal discount As Double = 0)
        Form(Named("TxtQty")) = qty
        If loose IsNot Nothing Then Form(Named("txtLoose")) = loose
        ' The server answers the quantity by rendering batch rows with their chksel boxes and
        ' amounts.
        Post("btndummy")
        ' Each checked batch row is reduced to its name prefix by cutting "chksel" off the end.
        ' Its other fields are then that prefix plus their own suffix.
        Dim checkedRows As List(Of String) = AllNamed("chksel").Where(Function(n) Form(n) = "on").Select(Function(n) n.Substring(0, n.Length - "chksel".Length)).ToList()
        Dim total As Double = checkedRows.Sum(Function(row) Val(Form(row & "TxtBAmount")))
        Dim tax, cess As Double
        For Each row As String In checkedRows
            ' The discount is shared in proportion to each row's amount. For example, 120 over
            ' rows of 100 and 50 gives 80 and 40. Each share is rounded on its own, so the shares
            ' can differ from the discount by a cent.
            Dim share As Double = If(total > 0, Math.Round(discount * Val(Form(row & "TxtBAmount")) / total, 2), 0)
            ' Only when hidTaxOnNet is "Y" is tax charged on the amount after its discount share.
            Dim base As Double = Val(Form(row & "TxtBAmount")) - If(Form("hidTaxOnNet") = "Y", share, 0)
            Dim rowTax As Double = base * Val(Form(row & "hidTxSlaper")) / 100
            ' Cess is charged only on rows that carry tax. For example, a base of 60 at 12% tax
            ' gives 7.2, and cess is then added on the same base.
            Dim rowCess As Double = If(rowTax > 0, base * Val(Form(row & "hidCessper")) / 100, 0)
            Form(row & "TxtBdisc") = share.ToString(CultureInfo.InvariantCulture)
            ' Row amounts are rounded here, but the totals add the unrounded values and are
            ' rounded only at the end.
            Form(row & "txtTaxAmount") = Math.Round(rowTax, 2).ToString(CultureInfo.InvariantCulture)
            Form(row & "txtCessAmount") = Math.Round(rowCess, 2).ToString(CultureInfo.InvariantCulture)
            tax += rowTax : cess += rowCess
        Next
        Form(Named("txtDiscount")) = discount.ToString(CultureInfo.InvariantCulture)
        Form(Named("hidTotalValue")) = total.ToString(CultureInfo.InvariantCulture)
        Form(Named("hidTaxAmount")) = Math.Round(tax, 2).ToString(CultureInfo.InvariantCulture)
        ' Nothing is posted here. The filled values travel with the next post, normally the add
        ' image in AddMedicine.
        Form(Named("hidCessAmount")) = Math.Round(cess, 2).ToString(CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>Picks a medicine, types its quantity and adds the row.</summary>
    Public Sub AddMedicine(ByVal itCode As String, ByVal qty As String, Optional ByVal loose As String = Nothing, Optional ByVal discount As Double = 0)
        PickMedicine(itCode)
        TypeQuantity(qty, loose, discount)
        ' imgAdd renders as an image input, so Post sends its .x and .y coordinates.
        Post(Named("imgAdd"))
    End Sub

    ''' <summary>Save as the Save button does it: through btDeleteBillDetl.</summary>
    Public Sub Save()
        ' Save is an event postback aimed at btDeleteBillDetl rather than a click on btSave.
        Post("btDeleteBillDetl", True)
    End Sub

    ''' <summary>Saves the issue of the medicines (code, quantity, …) and gives its issue number.</summary>
    Public Function SaveIssue(ByVal ParamArray medicines() As String) As String
        ' The arguments are code and quantity pairs, such as "M001", "2", "M003", "1". An odd
        ' count runs past the end of the array.
        For i As Integer = 0 To medicines.Length - 1 Step 2
            AddMedicine(medicines(i), medicines(i + 1))
        Next
        ' The number is read before saving, because after the save the page already shows the next
        ' one.
        Dim issueNo As String = Text("Div_Issue_Number")
        Save()
        Assert.Contains("ShowError('Info','Data saved successfully. ')", Html)
        Return issueNo
    End Function

    ''' <summary>A batch's stock at OU1 as whole and loose units.</summary>
    Public Shared Function Stock(ByVal itCode As String, ByVal batch As String) As Decimal()
        ' It returns {whole, loose}. Rows(0) throws when OU1 has no row for that medicine and
        ' batch.
        Dim row As DataRow = SiteTable("SELECT itn_qty, itn_loose FROM stock WHERE ou_code = 'OU1' AND it_code = @p0 AND itc_batchno = @p1", itCode, batch).Rows(0)
        Return {CDec(row("itn_qty")), CDec(row("itn_loose"))}
    End Function

    Private Shared Function SiteCommand(ByVal connection As NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
        connection.Open()
        Dim command As New NpgsqlCommand(sql, connection)
        For i As Integer = 0 To values.Length - 1
            ' Values bind in order to @p0, @p1 and so on, matching the placeholders in the SQL.
            command.Parameters.AddWithValue("p" & i, values(i))
        Next
        Return command
    End Function

    Public Shared Function SiteTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Site").ConnectionString)
            Dim table As New DataTable
            ' Load reads every row while the connection is open. The Using then closes the
            ' connection that SiteCommand opened.
            table.Load(SiteCommand(connection, sql, values).ExecuteReader())
            Return table
        End Using
    End Function

    Public Shared Sub SiteExecute(ByVal sql As String, ByVal ParamArray values() As Object)
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Site").ConnectionString)
            SiteCommand(connection, sql, values).ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function SiteValue(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim table As DataTable = SiteTable(sql, values)
        ' It gives Nothing when no row comes back, and the column's DBNull when the value itself
        ' is null.
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0)(0))
    End Function

End Class
