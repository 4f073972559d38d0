' Lets a user pick which branches a document template applies to, by drawing a checkbox list of
' branches and saving the checked ones as DocumentTemplateShopLink rows. Page_Load opens the local
' connection and, for document types 17 and 1002 in online mode with an InvenID other than 1, also
' opens a head office connection after a ping succeeds. ShowReport reads branches and existing
' links from head office when that connection is open, and otherwise from the local database.
' btnupdate_Click replaces the links on the local connection only, stamps the template's
' updatedate and redraws the list. Template and shop IDs come from the DocumentID and
' DocumentShopID query string values.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Text

Imports MySql.Data.MySqlClient
Imports MySql.Data.Types
Imports POSMySQL.POSControl
Imports ClsWebInventory
Imports CLRUtility

Partial Public Class Inventory_DocumentTemplateApplyToShop
    Inherits System.Web.UI.Page

    Private objDB As New CDBUtil
    Private objCnn As New MySqlConnection

    Private objDBHQ As New CDBUtil
    Private objCnnHQ As New MySqlConnection

    ''' <summary>
    ''' Set in Page_Load and read by ShowReport, so a postback recomputes it before the list is
    ''' redrawn.
    ''' </summary>
    Private onlineMode As Integer
    ''' <summary>
    ''' Stays 0 when InvenID is missing or not numeric, which still passes the InvenID &lt;&gt; 1
    ''' test in Page_Load.
    ''' </summary>
    Private InvId As Integer
    Private DBName As String = ""
    Private IPServer As String = ""

    ''' <summary>
    ''' Starts True so that pages which never try head office are not blocked by the check after the
    ''' Select.
    ''' </summary>
    Dim checkConHQ As Boolean = True
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            objCnn = objDB.EstablishConnection()


            If Not Request.QueryString("InvenID") Is Nothing And IsNumeric(Request.QueryString("InvenID")) Then
                InvId = Request.QueryString("InvenID")
            End If

            ' Only these two document types ask for the online mode; every other type works on the
            ' local database alone.
            If Request.QueryString("documenttypeid") = 17 Or Request.QueryString("documenttypeid") = 1002 Then
                onlineMode = Documents.CheckRequestOnlineMode(objDB, objCnn, Request.QueryString("documenttypeid"))
            Else
                onlineMode = 0
            End If

            Select Case Request.QueryString("documenttypeid")

                Case 17, 1002
                    If InvId <> 1 AndAlso onlineMode = 1 Then

                        Dim obj_Data As List(Of IPConnection_Data)
                        ' Only the first row is used. An empty list throws at obj_Data(0), the
                        ' outer Catch shows its message, and no list is drawn.
                        obj_Data = Shops.GetIPConnection(objDB, objCnn, 1, "")

                        If (onlineMode = 1) Then
                            DBName = obj_Data(0).DatabaseName
                            IPServer = obj_Data(0).IPConnection
                        Else
                            DBName = System.Configuration.ConfigurationSettings.AppSettings("DBName")
                            IPServer = System.Configuration.ConfigurationSettings.AppSettings("DBServer")
                        End If

                        ' If either value is blank, no connection is tried and checkConHQ stays
                        ' True, so ShowReport falls back to the local database because objCnnHQ is
                        ' not open.
                        If DBName <> "" And IPServer <> "" Then
                            Try
                                ' Pinging first avoids a connection attempt against an unreachable
                                ' host; either failure disables saving below.
                                If Shops.PingHost(IPServer) Then
                                    objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                                    checkConHQ = True
                                Else
                                    msgError.Text = "ไม่สามารถเชื้อมต่อกับสำนักงานใหญ่"
                                    checkConHQ = False
                                End If
                            Catch ex As Exception
                                msgError.Text = ex.Message
                                checkConHQ = False
                            End Try
                        End If

                    End If
            End Select

            ' Leaving here skips ShowReport, so the branch list stays empty and the update button
            ' stays disabled.
            If checkConHQ = False Then
                Me.btnupdate.Enabled = False
                msgError.Text = "ไม่สามารถเชื้อมต่อกับสำนักงานใหญ่"
                Exit Sub
            End If


            'Put user code to initialize the page here	
            If Not Page.IsPostBack Then

                ShowReport()

            End If

        Catch ex As Exception
            msgError.Text = ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' objCnnHQ may never have been opened here; it is still a connection object because the field
    ''' is created at construction.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload


        objCnn.Close()

        objCnnHQ.Close()


    End Sub
    ''' <summary>
    ''' Fills ShowShop with one checkbox row per branch. Branches are productlevel rows with isinv=1
    ''' and deleted=0, ordered by name. In online mode, once head office is connected, the branches
    ''' and the existing links both come from head office; else from the branch's own database.
    ''' </summary>
    Public Sub ShowReport()

        Dim objBuilder As New StringBuilder

        Dim dt_shop As New DataTable
        Dim dt_templateshop As New DataTable

        Dim buff As String = ""

        Select Case Request.QueryString("documenttypeid")
            Case 17, 1002
                ' Checking State as well as onlineMode sends the page to the local database
                ' whenever the head office connection was not set up.
                If onlineMode = 1 AndAlso objCnnHQ.State = ConnectionState.Open Then

                    dt_shop = objDB.List("SELECT * FROM productlevel WHERE isinv=1 AND deleted =0 ORDER BY productlevelname", objCnnHQ)

                    dt_templateshop = GetTemplateShopLink(objCnnHQ)
                Else
                    dt_shop = objDB.List("SELECT * FROM productlevel WHERE isinv=1 AND deleted =0 ORDER BY productlevelname", objCnn)

                    dt_templateshop = GetTemplateShopLink(objCnn)

                End If

            Case Else
                dt_shop = objDB.List("SELECT * FROM productlevel WHERE isinv=1 AND deleted =0 ORDER BY productlevelname", objCnn)

                dt_templateshop = GetTemplateShopLink(objCnn)

        End Select

        Dim i As Integer
        Dim y As Integer

        objBuilder.Append("<table class=""adminlist"" cellspacing=""1"">")
        objBuilder.Append("<thead>")
        objBuilder.Append("<tr style=""height:30px;"">")
        objBuilder.Append("<th style=""width:5%;""><input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11""></th>")
        objBuilder.Append("<th nowrap=""nowrap"">สาขา</th>")
        objBuilder.Append("</tr>")
        objBuilder.Append("</thead>")

        objBuilder.Append("<tbody>")


        If dt_shop.Rows.Count > 0 Then

            ' For each branch, a linear scan of the link rows decides whether its box starts
            ' checked.
            For i = 0 To dt_shop.Rows.Count - 1

                buff = ""

                If dt_templateshop.Rows.Count > 0 Then

                    For y = 0 To dt_templateshop.Rows.Count - 1

                        ' Matches the branch's productlevelid to the link's inventoryid. With
                        ' links for inventoryid 3 and 7, branch 7 gets checked and the scan stops
                        ' at the first match.
                        If dt_shop.Rows(i).Item("productlevelid") = dt_templateshop.Rows(y).Item("inventoryid") Then
                            buff = "checked=""checked"""
                            Exit For
                        End If

                    Next

                End If

                objBuilder.Append("<tr style=""height:30px;"">")
                ' All row checkboxes share the name chk, so the browser posts the checked values
                ' as one comma-joined field, and unchecked boxes send nothing.
                objBuilder.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & dt_shop.Rows(i).Item("productlevelid") & """ " & buff & "></td>")

                If Not IsDBNull(dt_shop.Rows(i).Item("productlevelname")) Then
                    objBuilder.Append("<td style=""text-align:left;"">" & Server.HtmlEncode(dt_shop.Rows(i).Item("productlevelname")) & "</td>")
                Else
                    ' A branch with no name shows its productlevelid so that the row is never
                    ' blank.
                    objBuilder.Append("<td style=""text-align:left;"">" & dt_shop.Rows(i).Item("productlevelid") & "</td>")
                End If

                objBuilder.Append("</tr>")

            Next
        End If

        objBuilder.Append("</tbody>")

        objBuilder.Append("<tfoot>")
        objBuilder.Append("<tr style=""height:25px;"">")
        objBuilder.Append("<td colspan=""2"">")
        objBuilder.Append("</td>")
        objBuilder.Append("</tr>")

        objBuilder.Append("</tfoot>")

        objBuilder.Append("</table>")

        ShowShop.InnerHtml = objBuilder.ToString

    End Sub
    Function GetTemplateShopLink(ByVal xObjCnn As MySqlConnection) As DataTable

        ' CInt throws when DocumentID or DocumentShopID is missing or not numeric, so the caller's
        ' Catch handles that case.
        Return objDB.List("SELECT * FROM DocumentTemplateShopLink WHERE TemplateID=" & CInt(Request.QueryString("DocumentID")) & " AND TemplateShopID=" & CInt(Request.QueryString("DocumentShopID")), xObjCnn)

    End Function

    Protected Sub btnupdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnupdate.Click

        Try

            Dim str As String = ""
            Dim array_chk As Integer()
            Dim strB As New StringBuilder
            ' Holds the checked productlevelid values, for example "3,7,12", or nothing when no
            ' box is checked.
            str = Request.Form("chk")

            If str <> "" Then

                If str.IndexOf(",") >= 0 Then
                    Dim MyArr() As String = str.Split(",")

                    ' Starts an empty array; each pass then grows it by one and fills the new last
                    ' slot, so "3,7,12" becomes {3, 7, 12}.
                    ReDim array_chk(-1)

                    For i = 0 To MyArr.Length - 1
                        ReDim Preserve array_chk(array_chk.Length)
                        array_chk(array_chk.Length - 1) = MyArr(i)
                    Next

                Else
                    ReDim array_chk(-1)
                    ReDim Preserve array_chk(array_chk.Length)
                    ' A single checked box posts no comma, so the one value becomes a one-item
                    ' array.
                    array_chk(array_chk.Length - 1) = str
                End If

                If array_chk.Length > 0 Then

                    ' Deletes all existing links for the template before the inserts, so the saved
                    ' set matches exactly what was checked.
                    objDB.sqlExecute("DELETE FROM DocumentTemplateShopLink WHERE TemplateID=" & CInt(Request.QueryString("DocumentID")) & " AND TemplateShopID=" & CInt(Request.QueryString("DocumentShopID")), objCnn)

                    For i = 0 To array_chk.Length - 1

                        ' All inserts are collected into one statement string and sent in a single
                        ' call after the loop.
                        strB.Append("INSERT INTO DocumentTemplateShopLink(TemplateID,TemplateShopID,InventoryID) VALUES(" & CInt(Request.QueryString("DocumentID")) & "," & CInt(Request.QueryString("DocumentShopID")) & "," & array_chk(i) & ");")

                    Next

                    objDB.sqlExecute(strB.ToString, objCnn)


                    objDB.sqlExecute("UPDATE documenttemplate SET updatedate=" + Utilitys.FormatDateTime(Now()) + "WHERE TemplateID=" & CInt(Request.QueryString("DocumentID")) & " AND TemplateShopID=" & CInt(Request.QueryString("DocumentShopID")), objCnn)

                End If

            Else

                ' No box checked means every link for this template is removed.
                objDB.sqlExecute("DELETE FROM DocumentTemplateShopLink WHERE TemplateID=" & CInt(Request.QueryString("DocumentID")) & " AND TemplateShopID=" & CInt(Request.QueryString("DocumentShopID")), objCnn)

                objDB.sqlExecute("UPDATE documenttemplate SET updatedate=" + Utilitys.FormatDateTime(Now()) + "WHERE TemplateID=" & CInt(Request.QueryString("DocumentID")) & " AND TemplateShopID=" & CInt(Request.QueryString("DocumentShopID")), objCnn)
            End If

            ' Redraws the list so the boxes show the saved state.
            ShowReport()

            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('ปรับปรุ่งข้อมูลเรียบร้อยแล้ว');", True)


        Catch ex As Exception
            ' Any failure during the save shows only a generic alert; the exception message is not
            ' displayed.
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('!! เกิดข้อผิดพลาดในการปรับปรุ่งข้อมูล');", True)

        End Try

    End Sub
End Class
