Imports System.Web.UI.WebControls

Namespace SiteWeb
Partial Public Class CIMGScreen
    Inherits CBasePage

    Dim BaseGarvadex As New CBaseClass()

#Region "Méthodes de chargements de page & de postback"

    ''' <summary>
    '''    Chargement de la page
    ''' </summary>
    Protected Overrides Sub LoadPage()
        ' The Admin panel appears only while images await acceptance, and the label shows that
        ' pending count.
        Dim Cpt As Integer
        Dim Screen As CScreen()
        Dim iNotAcceptedImagesCount As Integer = CScreen.GetNotAcceptedImagesCount

        Admin.Visible = (iNotAcceptedImagesCount > 0)

        Label1.Text = CNumericLS.GetNumeric_UnseenScreen(iNotAcceptedImagesCount)

        If Not Page.IsCallback Then

            ' In admin mode only the management control is shown and loaded with the user profile;
            ' the image grid is not built.
            GestionScreen.Visible = CBaseGarvadex.AdminClicked

            If CBaseGarvadex.AdminClicked Then


                CopyUserProfileFromUserToUC(Me.GestionScreen, User)

            Else
                If Not IsPostBack Then
                    ' Cpt numbers grid slots from 1 and drives the row and cell placement below.
                    Cpt = 1
                    Screen = GetScreen()
                    For Each sc As CScreen In Screen
                        Dim HplScreen As New HyperLink()
                        Dim Img As New ImageButton()
                        Dim sImageLoc As String

                        ' The newest accepted screen is looked up on each pass, so its description
                        ' can be prefixed when it appears on this page.
                        Dim LastScreen As CScreen = CScreen.GetLastScreen
                        Img.Width = Unit.Pixel(SiteSetting.IMAGE_WIDTH)
                        Img.Height = Unit.Pixel(SiteSetting.IMAGE_HEIGHT)
                        sImageLoc = String.Format("GetImage.aspx?ImgID={0}&size=big", sc.ID)
                        Img.ImageUrl = sImageLoc

                        HplScreen.Width = Unit.Pixel(SiteSetting.IMAGE_WIDTH)
                        HplScreen.Height = Unit.Pixel(SiteSetting.IMAGE_HEIGHT)
                        ' The prefix is written into sc.Desc itself, so the tooltip below carries
                        ' it.
                        If LastScreen.ID = sc.ID Then sc.Desc = Traduction.Traduction_IDX_LastScreen(Session("Language")) & " : " & sc.Desc
                        HplScreen.ToolTip = Traduction.Traduction_Screen_Title(Session("Language")) & sc.Desc
                        HplScreen.ImageUrl = sImageLoc
                        HplScreen.NavigateUrl = String.Format("CScreenDetail.aspx?ImgID={0}", sc.ID)
                        HplScreen.Controls.Add(Img)
                        ' MyTable row 0 is never filled, and four images go on each row. Slot 1
                        ' goes to row 1, cell 0; slot 6 to row 2, cell 1; slot 16 to row 4, cell
                        ' 3.
                        With MyTable.Rows((Cpt - 1) \ 4 + 1).Cells((Cpt - 1) Mod 4)
                            .Controls.Add(HplScreen)
                        End With
                        Cpt += 1
                    Next
                    ' The pager's page count comes from CScreen.GetPageCount, which counts only
                    ' accepted images.
                    Me.RefreshWebPagerControl("ctlDataPager.ascx", SiteSetting.NB_PAGE, CScreen.GetPageCount, SiteSetting.NB_PAGE_DISPLAYED, 0)
                End If
            End If
        Else
            ' Rows 1 to 4 and cells 0 to 3 are exactly the 16 slots the placement formula can
            ' fill, so they are emptied before the grid is rebuilt.
            For Cpt = 1 To 4
                For Cpt2 As Integer = 0 To 3
                    MyTable.Rows(Cpt).Cells(Cpt2).Controls.Clear()
                Next
            Next

            Cpt = 1
            Screen = GetScreen()
            CScreen.GetImages(False, CurrentPage + 1)

            For Each sc As CScreen In Screen
                Dim HplScreen As New HyperLink()
                Dim Img As New ImageButton()
                Dim sImageLoc As String

                Dim LastScreen As CScreen = CScreen.GetLastScreen
                Img.Width = Unit.Pixel(SiteSetting.IMAGE_WIDTH)
                Img.Height = Unit.Pixel(SiteSetting.IMAGE_HEIGHT)
                sImageLoc = String.Format("GetImage.aspx?ImgID={0}&size=big", sc.ID)
                Img.ImageUrl = sImageLoc

                HplScreen.Width = Unit.Pixel(SiteSetting.IMAGE_WIDTH)
                HplScreen.Height = Unit.Pixel(SiteSetting.IMAGE_HEIGHT)
                If LastScreen.ID = sc.ID Then sc.Desc = Traduction.Traduction_IDX_LastScreen(Session("Language")) & " : " & sc.Desc
                HplScreen.ToolTip = Traduction.Traduction_Screen_Title(Session("Language")) & sc.Desc
                HplScreen.ImageUrl = sImageLoc
                HplScreen.NavigateUrl = String.Format("CScreenDetail.aspx?ImgID={0}", sc.ID)
                HplScreen.Controls.Add(Img)
                With MyTable.Rows((Cpt - 1) \ 4 + 1).Cells((Cpt - 1) Mod 4)
                    .Controls.Add(HplScreen)
                End With
                Cpt += 1
            Next
        End If
        
    End Sub

#End Region

End Class
End Namespace
