' Builds a ribbon on an Infragistics toolbars manager from one flat list of configuration rows.
' The rows are first sorted by their Type text into tabs, groups and tools, and rows of any other
' type are dropped. Nested loops then place each visible group under the tab whose Id equals its
' Id_tab, and each visible tool under the group whose Id equals its Id_group. A hidden tab or
' group therefore hides everything beneath it. The nested grid class holds no code.
Imports Infragistics.Win.UltraWinToolbars
Imports ixledor.[global]

Public Class xinfragistics

    Public Class grid

    End Class

End Class

Public Class toolbar
    ''' <summary>
    ''' utm is changed in place, and Lst must not be Nothing. Tabs, groups and tools appear on the
    ''' ribbon in the order their rows have in Lst.
    ''' </summary>
    Public Shared Sub puss_create_ultratoolbars_manager(ByRef utm As UltraToolbarsManager, ByVal Lst As List(Of system_config.cls_toolbarsmanager_configuration))
        Try
            Dim lstTabs As New List(Of system_config.cls_toolbarsmanager_configuration)
            Dim lstGroups As New List(Of system_config.cls_toolbarsmanager_configuration)
            Dim lstTools As New List(Of system_config.cls_toolbarsmanager_configuration)

            For Each item In Lst
                Select Case item.Type
                    Case "tab"
                        lstTabs.Add(item)
                    Case "group"
                        lstGroups.Add(item)
                    Case "tool"
                        lstTools.Add(item)
                End Select
            Next

            For Each itemTab In lstTabs
                If itemTab.Visible = True Then
                    Dim RibbonTaba As New RibbonTab(itemTab.Key, itemTab.Caption)
                    utm.Ribbon.Tabs.Add(RibbonTaba)

                    With RibbonTaba

                        ' The whole group list is scanned again for every tab, and the whole tool
                        ' list for every group.
                        For Each itemGroup In lstGroups
                            If itemGroup.Visible = True Then
                                If itemGroup.Id_tab = itemTab.Id Then

                                    Dim RibbonGroupa As New RibbonGroup(itemGroup.Key, itemGroup.Caption)
                                    .Groups.Add(RibbonGroupa)
                                    RibbonGroupa.PreferredToolSize = 3  '0:default,1:image only,2:normal,3:large

                                    For Each itemTool In lstTools
                                        If itemTool.Visible = True Then
                                            If itemTool.Id_group = itemGroup.Id Then
                                                ' The same Key is used twice: once to register the
                                                ' tool in utm.Tools, then by the group's AddTool. So
                                                ' the tool has to be registered before the group can
                                                ' place it.
                                                Dim bbtona As New ButtonTool(itemTool.Key)
                                                bbtona.SharedProps.Caption = itemTool.Caption

                                                'large image
                                                If itemTool.Image_large IsNot Nothing Then
                                                    ' The stream is left open, as Image.FromStream needs
                                                    ' it for the whole life of the image.
                                                    Dim msa = New IO.MemoryStream(itemTool.Image_large)
                                                    bbtona.SharedProps.AppearancesLarge.Appearance.Image = Drawing.Image.FromStream(msa)
                                                End If

                                                'small image
                                                If itemTool.Image_small IsNot Nothing Then
                                                    Dim msa = New IO.MemoryStream(itemTool.Image_small)
                                                    bbtona.SharedProps.AppearancesSmall.Appearance.Image = Drawing.Image.FromStream(msa)
                                                End If

                                                'preferred size on ribbon
                                                If itemTool.Size = 0 Then
                                                    bbtona.InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
                                                ElseIf itemTool.Size = 1 Then
                                                    bbtona.InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Normal
                                                End If

                                                utm.Tools.Add(bbtona)
                                                RibbonGroupa.Tools.AddTool(itemTool.Key)
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        Next

                    End With
                End If
            Next

        Catch ex As Exception
            ' Tabs and groups added before the failure stay on utm, so an error can leave a partly
            ' built ribbon.
            Throw ex
        End Try
    End Sub

End Class
