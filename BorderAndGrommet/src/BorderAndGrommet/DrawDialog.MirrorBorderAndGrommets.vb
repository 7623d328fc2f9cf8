Imports Cyrofen.Interop.VGCore

Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits System.Windows.Controls.UserControl


    '-----------------------------------------------------------------------
    'createborderMirror()
    '-----------------------------------------------------------------------
    Public Function createborderMirror(ByVal unitAwareborderSize As Double) As Boolean
        ' Finds or creates the border layer and collects the edge artwork on it. It then cuts four
        ' border-wide strips and four corner squares from that artwork, grows the page, and moves
        ' and mirrors each piece outward. The layer search runs from the top layer down, skips
        ' guides layers and stops at the first layer titled Border_and_Grommet_title.Item(3), so a
        ' second run reuses that layer.
        Dim borderLayerExists As Boolean = False
        ' layerCount is read once and serves only the search loop. The copy loop below reads
        ' Layers.Count again, so it also sees a border layer created in between.
        Dim layerCount As Integer = CyrofenDraw.ActivePage.Layers.Count
        Dim i As Integer

        'turn on master page      
        For i = layerCount To 1 Step -1
            If Not CyrofenDraw.ActivePage.Layers.Item(i).IsGuidesLayer Then
                If CyrofenDraw.ActivePage.Layers.Item(i).Name = Border_and_Grommet_title.Item(3) Then
                    CyrofenDraw.ActivePage.Layers.Item(i).Activate()
                    borderLayerExists = True
                    Exit For
                End If
            End If
        Next

        'create mirror border layer
        If borderLayerExists = False Then
            ' Activate makes the new layer the ActiveLayer, and every shape created, pasted or
            ' cropped below lands on it.
            Dim borderLayer As Layer = CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title.Item(3)) 'set layer to border
            borderLayer.Activate()
        End If

        'change bleed to full page
        Dim fullPage As Shape = CyrofenDraw.ActiveLayer.CreateRectangle(0, CyrofenDraw.ActivePage.SizeHeight, CyrofenDraw.ActivePage.SizeWidth, 0, 0, 0, 0, 0)
        ' With no fill and no outline the full-page rectangle stays invisible. It still guarantees
        ' that Shapes.Item(1) exists when no artwork reaches an edge, and it gives the group the
        ' full page bounds for cropping.
        fullPage.Fill.ApplyNoFill()
        fullPage.Outline.SetNoOutline()

        'Copy all shapes to Border Layer, then create selection
        For i = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            ' This loop walks the layers from the top down and copies each qualifying visible
            ' shape onto the active border layer.
            If Not CyrofenDraw.ActivePage.Layers.Item(i).IsGuidesLayer Then 'Ignore Guides layer
                ' The border layer itself is skipped, so shapes already on it, including the
                ' rectangle just made, are not copied onto it a second time.
                If Not CyrofenDraw.ActivePage.Layers.Item(i).Name = Border_and_Grommet_title.Item(3) Then 'Ignore Border layer
                    If CyrofenDraw.ActivePage.Layers.Item(i).Visible Then 'Ignore hidden layers
                        If CyrofenDraw.ActivePage.Layers.Item(i).Shapes.Count > 0 Then 'Ignore layers w/o shapes
                            Dim l As Integer
                            ' Shapes are visited from last to first. Only copies are added to the
                            ' border layer, so this layer's count does not change while the loop
                            ' runs.
                            For l = CyrofenDraw.ActivePage.Layers.Item(i).Shapes.Count To 1 Step -1
                                If CyrofenDraw.ActivePage.Layers.Item(i).Shapes.Item(l).Visible Then 'Ignore hidden shapes
                                    ' copyShapeToLayer copies a shape only when it reaches within
                                    ' borderSize.Text of a page edge. That test uses the dialog
                                    ' text, not unitAwareborderSize.
                                    copyShapeToLayer(CyrofenDraw.ActivePage.Layers.Item(i).Shapes.Item(l), CyrofenDraw.ActiveLayer)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Next


        'Select border layer shapes & Group
        CyrofenDraw.ActiveLayer.Shapes.Item(1).CreateSelection()
        ' The count is taken after the copies, so it covers the full-page rectangle plus every
        ' copied edge shape.
        Dim layerSize As Integer = CyrofenDraw.ActiveLayer.Shapes.Count
        Dim q As Integer
        ' Shapes.Item(1) is already selected by CreateSelection, and this loop adds it again with
        ' all the others, so the whole layer ends up in one selection.
        For q = 1 To layerSize
            CyrofenDraw.ActiveLayer.Shapes.Item(q).AddToSelection()
        Next
        ' After grouping, ActiveSelection is the single group, and the first crop below acts on
        ' it.
        CyrofenDraw.ActiveSelection.Group()
        ' This clipboard copy of the complete group is what each Paste below restores after a
        ' crop.
        CyrofenDraw.ActiveSelection.Copy()


        ' The eight ranges hold the crop results. They keep their positions through resizePage and
        ' are moved and flipped only afterwards.
        Dim croppedTopShape, croppedBottomShape, croppedLeftShape, _
            croppedRightShape, croppedTopLeftShape, croppedTopRightShape, _
            croppedBottomLeftShape, croppedBottomRightShape As ShapeRange


        'crop border piece and paste in layer
        croppedTopShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, CyrofenDraw.ActivePage.SizeHeight - unitAwareborderSize, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight)
        ' Paste puts a fresh, uncropped copy of the group on the layer as the new selection, so
        ' the bottom crop cuts the full artwork again. The top strip spans SizeHeight - border to
        ' SizeHeight, for example 23 to 24 on a 24-high page with a border of 1.
        CyrofenDraw.ActiveLayer.Paste()
        ' The bottom strip runs from y 0 up to the border size across the full page width.
        croppedBottomShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, 0, CyrofenDraw.ActivePage.SizeWidth, unitAwareborderSize)
        CyrofenDraw.ActiveLayer.Paste()
        ' The left strip is border-wide and full height, from x 0 to x = unitAwareborderSize.
        croppedLeftShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, 0, unitAwareborderSize, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        ' The right strip mirrors the left one, from SizeWidth - border to SizeWidth. On a 36-wide
        ' page with a border of 1 that is 35 to 36.
        croppedRightShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", CyrofenDraw.ActivePage.SizeWidth - unitAwareborderSize, 0, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        ' Each corner piece is a border-by-border square cut from the matching page corner. It
        ' fills the gap where two outward strips would otherwise leave an empty corner.
        croppedTopLeftShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, CyrofenDraw.ActivePage.SizeHeight - unitAwareborderSize, unitAwareborderSize, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        croppedTopRightShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", CyrofenDraw.ActivePage.SizeWidth - unitAwareborderSize, CyrofenDraw.ActivePage.SizeHeight - unitAwareborderSize, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        croppedBottomLeftShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, 0, unitAwareborderSize, unitAwareborderSize)
        CyrofenDraw.ActiveLayer.Paste()
        ' No Paste follows the last crop, so no spare uncropped group is left on the layer.
        croppedBottomRightShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", CyrofenDraw.ActivePage.SizeWidth - unitAwareborderSize, 0, CyrofenDraw.ActivePage.SizeWidth, unitAwareborderSize)
        ' The page is resized only after all crops, because every crop rectangle reads the current
        ' page size. Resizing first would change SizeWidth and SizeHeight and shift the strips.
        resizePage(unitAwareborderSize) 'expand page by borderSize on each side

        'Move cropped shapes to proper locations
        croppedTopShape.Move(0, unitAwareborderSize)
        ' The move lifts the top strip by one border width so it sits just outside the old top
        ' edge, for example from 23..24 to 24..25. The vertical flip then mirrors it, so the row
        ' touching the page repeats the edge artwork.
        croppedTopShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipVertical)
        ' The bottom strip is handled the same way downward: moved below y 0, then flipped
        ' vertically.
        croppedBottomShape.Move(0, -unitAwareborderSize)
        croppedBottomShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipVertical)
        ' The left strip moves out past x 0 and is flipped horizontally, so its inner side matches
        ' the left edge.
        croppedLeftShape.Move(-unitAwareborderSize, 0)
        croppedLeftShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipHorizontal)
        ' The right strip moves out by one border width and is flipped horizontally, matching the
        ' right edge.
        croppedRightShape.Move(unitAwareborderSize, 0)
        croppedRightShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipHorizontal)
        ' Each corner square moves one border width out along both axes and is flipped both ways.
        ' It then mirrors the page corner diagonally and meets the ends of both neighbouring
        ' strips.
        croppedTopLeftShape.Move(-unitAwareborderSize, unitAwareborderSize)
        croppedTopLeftShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)
        croppedTopRightShape.Move(unitAwareborderSize, unitAwareborderSize)
        croppedTopRightShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)
        croppedBottomLeftShape.Move(-unitAwareborderSize, -unitAwareborderSize)
        croppedBottomLeftShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)
        croppedBottomRightShape.Move(unitAwareborderSize, -unitAwareborderSize)
        croppedBottomRightShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)

        ' The function returns True on every path that reaches its end.
        Return True
    End Function


    '-----------------------------------------------------------------------
    'ResizePage()
    '-----------------------------------------------------------------------
    Public Function resizePage(ByVal borderSize As Double) As Boolean 'resizes page by the size of the border
        ' The size is set on the master page, so it applies to the whole document.
        CyrofenDraw.ActiveDocument.MasterPage.SetSize(CyrofenDraw.ConvertUnits(actualPageSizeWidth, CyrofenDraw.ActiveDocument.Rulers.HUnits, cdrUnit.cdrInch) + (borderSize * 2), CyrofenDraw.ConvertUnits(actualPageSizeHeight, CyrofenDraw.ActiveDocument.Rulers.VUnits, cdrUnit.cdrInch) + (borderSize * 2))
        ' Only the page sides are converted from ruler units to inches, so borderSize must already
        ' be in inches. The border is added twice per axis: a 24 x 36 inch page with a border of 1
        ' becomes 26 x 38. The function always returns True.
        Return True
    End Function


    '-----------------------------------------------------------------------
    'createGrommet()
    '-----------------------------------------------------------------------
    Public Function createGrommet(ByVal G_size As Double) As Cyrofen.Interop.CyrofenDRAW.Shape
        ' Builds one grommet template on the grommet layer: an outer ring, a registration-coloured
        ' hole, an inner ring and a cross. The pieces are grouped and named, and the group is
        ' returned for placeGrommets to duplicate.
        Dim grommetLayerExists As Boolean = False

        ' The grommet layer is found the same way as the border layer: top down, guides skipped,
        ' first matching title wins.
        For i = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            If Not CyrofenDraw.ActivePage.Layers.item(i).IsGuidesLayer Then
                If CyrofenDraw.ActivePage.Layers.item(i).Name = Border_and_Grommet_title.Item(1) Then
                    CyrofenDraw.ActivePage.Layers.item(i).Activate()
                    grommetLayerExists = True
                    Exit For
                End If
            End If
        Next

        'If grommet layer not present already, create new layer
        If Not grommetLayerExists Then
            ' When no grommet layer is found, a new one titled Border_and_Grommet_title.Item(1) is
            ' created and activated, so the circles below are drawn on it.
            CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title.Item(1)).Activate()
        End If


        Dim grommetRing As Cyrofen.Interop.CyrofenDRAW.Shape
        ' The radii are fractions of G_size. For G_size 1, the ring is 1 across, the registration
        ' hole 0.9 and the inner ring 0.7. Shapes are stacked in creation order, so each smaller
        ' circle sits above the larger one.
        grommetRing = CyrofenDraw.ActiveLayer.CreateEllipse2(G_size * 0.5, G_size * 0.5, G_size * 0.5, G_size * 0.5, 90, 90, False)
        grommetRing.Style.StringAssign("{""fill"":{""type"":""1"",""secondaryColor"":""CMYK,USER,0,0,0,0,100,00000000-0000-0000-0000-000000000000"",""primaryColor"":""REGCOLOR,USER,0,00000000-0000-0000-0000-000000000000"",""overprint"":""0"",""screenSpec"":""0,0,45000000,60,0""},""outline"":{""color"":""CMYK,USER,0,0,0,100,100,00000000-0000-0000-0000-000000000000"",""width"":""0""},""transparency"":{}}")
        ' SetNoOutline runs after StringAssign, so the ring ends with no outline whatever the
        ' style string sets.
        grommetRing.Outline.SetNoOutline()

        Dim grommetHole As Cyrofen.Interop.CyrofenDRAW.Shape = CyrofenDraw.ActiveLayer.CreateEllipse2(G_size * 0.45, G_size * 0.45, G_size * 0.45, G_size * 0.45, 90, 90, False)
        ' The hole gets a uniform registration-colour fill, so it prints on every separation.
        grommetHole.Fill.UniformColor.RegistrationAssign()
        grommetHole.Outline.SetNoOutline()

        Dim grommetInnerRing As Cyrofen.Interop.CyrofenDRAW.Shape = CyrofenDraw.ActiveLayer.CreateEllipse2(G_size * 0.35, G_size * 0.35, G_size * 0.35, G_size * 0.35, 90, 90, False)
        ' This is the same style string as the outer ring, and the two should stay identical.
        grommetInnerRing.Style.StringAssign("{""fill"":{""type"":""1"",""secondaryColor"":""CMYK,USER,0,0,0,0,100,00000000-0000-0000-0000-000000000000"",""primaryColor"":""REGCOLOR,USER,0,00000000-0000-0000-0000-000000000000"",""overprint"":""0"",""screenSpec"":""0,0,45000000,60,0""},""outline"":{""color"":""CMYK,USER,0,0,0,100,100,00000000-0000-0000-0000-000000000000"",""width"":""0""},""transparency"":{}}")
        ' The inner ring, like the outer ring, has its outline removed after the style is applied.
        grommetInnerRing.Outline.SetNoOutline()

        ' The circles are created at different centres, so they must be aligned to the ring's
        ' centre before grouping.
        grommetHole.AlignToShape(cdrAlignType.cdrAlignHCenter Or cdrAlignType.cdrAlignVCenter, grommetRing, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
        grommetInnerRing.AlignToShape(cdrAlignType.cdrAlignHCenter Or cdrAlignType.cdrAlignVCenter, grommetRing, cdrTextAlignOrigin.cdrTextAlignBoundingBox)

        'Create X notch inside hole
        Dim X_rec As Cyrofen.Interop.CyrofenDRAW.Shape = CyrofenDraw.ActiveLayer.CreateRectangle(G_size * 0.8, 0, 0, G_size * 0.1, 0, 0, 0, 0)
        X_rec.Fill.UniformColor.RegistrationAssign()
        X_rec.Outline.SetNoOutline()

        ' The duplicate starts over the original bar and is turned 90 degrees, so the two bars
        ' cross.
        Dim X_rec_dup As Cyrofen.Interop.CyrofenDRAW.Shape = X_rec.Duplicate(0, 0)
        X_rec_dup.Rotate(90)

        ' Weld merges the crossing bars into one new shape. The two source bars are deleted
        ' afterwards, so only the welded cross stays on the layer.
        Dim X As Cyrofen.Interop.CyrofenDRAW.Shape = X_rec_dup.Weld(X_rec, True, True)
        X_rec.Delete()
        X_rec_dup.Delete()
        ' The cross is centred on the ring's bounding box, like the hole and the inner ring.
        X.AlignToShape(cdrAlignType.cdrAlignHCenter Or cdrAlignType.cdrAlignVCenter, grommetRing, cdrTextAlignOrigin.cdrTextAlignBoundingBox)

        ' The cross and the three circles are added to the selection so Group can combine them
        ' into one shape.
        X.AddToSelection()
        grommetRing.AddToSelection()
        grommetHole.AddToSelection()
        grommetInnerRing.AddToSelection()
        ' The returned group is a template; placeGrommets duplicates it and then deletes it.
        Dim grommet As Cyrofen.Interop.CyrofenDRAW.Shape = CyrofenDraw.ActiveSelection.Group()
        ' The group takes the grommet layer's title as its name.
        grommet.Name = Border_and_Grommet_title.Item(1)
        Return grommet
    End Function

    '-----------------------------------------------------------------------
    'placeGrommets()
    '-----------------------------------------------------------------------
    Public Function placeGrommets(ByVal Margin As Double, ByVal Grommet As Shape) As Boolean
        ' Margin is the distance from each page edge to a grommet centre. Every enabled side
        ' builds its own row, and corners are placed separately. The template is deleted at the
        ' end. For each row a first duplicate is set at one end, and the rest are added to a
        ' selection. The last is moved to the other end, and AlignAndDistribute spaces all centres
        ' evenly.
        Dim vCount As Integer = numGrommetsVertical
        ' Left and right rows use numGrommetsVertical, and top and bottom rows use
        ' numGrommetsHorizontal.
        Dim hCount As Integer = numGrommetsHorizontal

        ' The bottom row runs left to right at CenterY = Margin.
        If grommetsInBottomPressed Then

            ' Duplicate(0, 0) leaves the copy exactly over the template, and it is then positioned
            ' by its centre.
            Dim G_bottom As Shape = Grommet.Duplicate(0, 0)
            G_bottom.Name = "bottom"
            G_bottom.CenterX = Margin
            G_bottom.CenterY = Margin

            ' The array has hCount - 1 slots (0 to hCount - 2), which together with
            ' G_bottom makes hCount grommets. For example, 5 gives G_bottom plus 4 duplicates.
            ' The last is moved to the far end, and distributing centres spaces all of them evenly
            ' between the two ends.
            If hCount > 2 Then
                Dim G_bArray(hCount - 2) As Shape
                ' CreateSelection replaces any earlier selection, so the distribute below acts
                ' only on this row.
                CyrofenDraw.ActiveLayer.Shapes.Item(G_bottom.Name).CreateSelection()
                For i = 0 To hCount - 2
                    G_bArray(i) = G_bottom.Duplicate(0, 0)
                    G_bArray(i).AddToSelection()
                Next
                ' Last is the final array slot, hCount - 2, which becomes the far end of the row.
                ' With a width of 48, a Margin of 1 and hCount 5, the centres end at 1, 12.5, 24,
                ' 35.5 and 47.
                G_bArray.Last.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
                G_bArray.Last.CenterY = Margin
                ' Only horizontal centres are distributed. All duplicates were made after CenterY
                ' was set, so they already share one height.
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHDistributeCenter, cdrAlignDistributeV.cdrAlignDistributeVNone, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            Else
                ' For an hCount of 2 or less, including 0 or 1, the row still gets two grommets,
                ' one at each end.
                CyrofenDraw.ActiveLayer.Shapes.Item(G_bottom.Name).CreateSelection()
                Dim G_bottomRight As Shape = G_bottom.Duplicate(0, 0)
                G_bottomRight.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
                G_bottomRight.CenterY = Margin
                G_bottomRight.AddToSelection()
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHDistributeCenter, cdrAlignDistributeV.cdrAlignDistributeVNone, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            End If
        End If

        ' The top row repeats the bottom row's steps at CenterY = SizeHeight - Margin.
        If grommetsInTopPressed Then
            Dim G_top As Shape = Grommet.Duplicate(0, 0)
            G_top.Name = "top"
            G_top.CenterX = Margin
            G_top.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin

            ' The top row uses the same hCount, so top and bottom always hold the same number of
            ' grommets.
            If hCount > 2 Then
                Dim G_tArray(hCount - 2) As Shape
                CyrofenDraw.ActiveLayer.Shapes.Item(G_top.Name).CreateSelection()
                For i = 0 To hCount - 2
                    G_tArray(i) = G_top.Duplicate(0, 0)
                    G_tArray(i).AddToSelection()
                Next
                G_tArray.Last.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
                G_tArray.Last.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHDistributeCenter, cdrAlignDistributeV.cdrAlignDistributeVNone, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            Else
                CyrofenDraw.ActiveLayer.Shapes.Item(G_top.Name).CreateSelection()
                Dim G_topRight As Shape = G_top.Duplicate(0, 0)
                G_topRight.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
                G_topRight.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin
                G_topRight.AddToSelection()
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHDistributeCenter, cdrAlignDistributeV.cdrAlignDistributeVNone, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            End If
        End If

        ' The left row is set at CenterX = Margin and distributed vertically instead of
        ' horizontally.
        If grommetsInLeftPressed Then
            Dim G_left As Shape = Grommet.Duplicate(0, 0)
            G_left.Name = "Left"
            G_left.CenterX = Margin
            G_left.CenterY = Margin

            ' The left row runs upward from the bottom at Margin to the top at SizeHeight -
            ' Margin.
            If vCount > 2 Then
                ' The array has vCount - 1 slots, and with G_left that gives vCount grommets on
                ' the side.
                Dim G_lArray(vCount - 2) As Shape
                CyrofenDraw.ActiveLayer.Shapes.Item(G_left.Name).CreateSelection()
                For i = 0 To vCount - 2
                    G_lArray(i) = G_left.Duplicate(0, 0)
                    G_lArray(i).AddToSelection()
                Next
                G_lArray.Last.CenterX = Margin
                G_lArray.Last.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin
                ' Only vertical centres are distributed, from the bottom one at Margin to the top
                ' one at SizeHeight - Margin.
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHNone, cdrAlignDistributeV.cdrAlignDistributeVDistributeCenter, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            Else
                ' For a vCount of 2 or less the left side gets exactly two grommets, at the bottom
                ' and top ends.
                CyrofenDraw.ActiveLayer.Shapes.Item(G_left.Name).CreateSelection()
                Dim G_leftTop As Shape = G_left.Duplicate(0, 0)
                G_leftTop.CenterX = Margin
                G_leftTop.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin
                G_leftTop.AddToSelection()
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHNone, cdrAlignDistributeV.cdrAlignDistributeVDistributeCenter, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            End If
        End If

        ' The right row repeats the left row's steps at CenterX = SizeWidth - Margin.
        If grommetsInRightPressed Then
            Dim G_right As Shape = Grommet.Duplicate(0, 0)
            G_right.Name = "right"
            G_right.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
            G_right.CenterY = Margin

            ' The right side uses vCount, matching the left side.
            If vCount > 2 Then
                Dim G_rArray(vCount - 2) As Shape
                CyrofenDraw.ActiveLayer.Shapes.Item(G_right.Name).CreateSelection()
                For i = 0 To vCount - 2
                    G_rArray(i) = G_right.Duplicate(0, 0)
                    G_rArray(i).AddToSelection()
                Next
                G_rArray.Last.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
                G_rArray.Last.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHNone, cdrAlignDistributeV.cdrAlignDistributeVDistributeCenter, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            Else
                CyrofenDraw.ActiveLayer.Shapes.Item(G_right.Name).CreateSelection()
                Dim G_rightTop As Shape = G_right.Duplicate(0, 0)
                G_rightTop.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
                G_rightTop.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin
                G_rightTop.AddToSelection()
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHNone, cdrAlignDistributeV.cdrAlignDistributeVDistributeCenter, cdrAlignShapesTo.cdrAlignShapesToLastSelected, cdrDistributeArea.cdrDistributeToSelection, False, cdrTextAlignOrigin.cdrTextAlignBoundingBox)
            End If
        End If

        ' The four duplicates sit at the margin-inset corners, and all four share the name "corner".
        If grommetsInCornersPressed Then

            ' Corner grommets are separate duplicates, placed directly without any distribution.
            Dim G_topLeft As Shape = Grommet.Duplicate(0, 0)
            G_topLeft.Name = "corner"
            G_topLeft.CenterX = Margin
            G_topLeft.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin

            Dim G_bottomLeft As Shape = Grommet.Duplicate(0, 0)
            G_bottomLeft.Name = "corner"
            G_bottomLeft.CenterX = Margin
            G_bottomLeft.CenterY = Margin

            Dim G_topRight As Shape = Grommet.Duplicate(0, 0)
            G_topRight.Name = "corner"
            G_topRight.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
            G_topRight.CenterY = CyrofenDraw.ActivePage.SizeHeight - Margin

            Dim G_bottomRight As Shape = Grommet.Duplicate(0, 0)
            G_bottomRight.Name = "corner"
            G_bottomRight.CenterX = CyrofenDraw.ActivePage.SizeWidth - Margin
            G_bottomRight.CenterY = Margin

        End If

        ' The template from createGrommet is removed here, so callers must not use the passed
        ' shape after this call.
        Grommet.Delete()

        ' The function returns True on every path that reaches its end.
        Return True
    End Function


    '-----------------------------------------------------------------------
    'saveFileInfo()            
    '-----------------------------------------------------------------------
    Public Function saveFileInfo() As Boolean

        ' This records the page size at the moment of the call, so it depends on whether
        ' resizePage has already run.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("actualPageSizeWidth", 1) = CyrofenDraw.ActivePage.SizeWidth   'Set custom property (Version 1)
        ' Each value is written as a property on the border layer, which is looked up by title on
        ' every line, so that layer must exist on the active page. The width and height stored are
        ' the page size at the time of the call.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("actualPageSizeHeight", 1) = CyrofenDraw.ActivePage.SizeHeight
        ' Only the horizontal ruler unit is stored, under dialogUnits.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("dialogUnits", 1) = CyrofenDraw.ActiveDocument.Rulers.HUnits
        ' Text boxes are stored as raw text, without parsing or unit conversion.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("borderSize", 1) = borderSize.Text
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetSize", 1) = grommetSize.Text
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("marginFromPage", 1) = marginFromPage.Text
        ' The two distribution radio choices are stored as their IsChecked values, alongside the
        ' per-side counts and spacings.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("distributionPerSide", 1) = grommetsPerSideRadio.IsChecked
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("numOfGrommetsVertical", 1) = numOfGrommetsVertical.Text
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("numOfGrommetsHorizontal", 1) = numOfGrommetsHorizontal.Text
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("distributionSpacing", 1) = grommetsSpacingRadio.IsChecked
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetSpacingVertical", 1) = grommetSpacingVertical.Text
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetSpacingHorizontal", 1) = grommetSpacingHorizontal.Text
        ' The five side and corner flags placeGrommets reads are stored as they stand.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetsInCornersPressed", 1) = grommetsInCornersPressed
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetsInTopPressed", 1) = grommetsInTopPressed
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetsInBottomPressed", 1) = grommetsInBottomPressed
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetsInLeftPressed", 1) = grommetsInLeftPressed
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("grommetsInRightPressed", 1) = grommetsInRightPressed
        ' The border type is stored as the combo box's index, not its text.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("borderTypeComboBoxSelectedIndex", 1) = borderTypeComboBox.SelectedIndex
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("borderColorHex", 1) = borderColorHex
        ' This marks the page as already processed by this dialog.
        CyrofenDraw.ActivePage.Layers.Item(Border_and_Grommet_title.Item(3)).Properties.Item("pageProcessed", 1) = True

        ' The function always returns True once every property is written.
        Return True
    End Function

End Class
End Namespace
