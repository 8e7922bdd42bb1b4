' Stores cartogram IDs as code-1000 strings inside Xrecords. One list lives in the drawing's named
' objects dictionary under XDataKey. Per-entity lists live in extension dictionaries under
' XDataKey, the two boundary keys and the splitter key. Writers never edit a record in place: they
' build a new ResultBuffer, wrap it in a fresh Xrecord, replace the key with SetAt and register it
' with the caller's transaction. NOD lookups compare only the text before the first "|", while
' entity lookups compare whole values. Drawing-wide passes select by DXF type name through the
' active document's Editor.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Entity = Autodesk.AutoCAD.DatabaseServices.Entity

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil


''' <summary>
''' All members are Shared and the class keeps no state of its own. Each method reaches the drawing
''' through the transaction it is given, or through the active document for the NOD and for
''' selections.
''' </summary>
Friend Class XDataClass

#Region "NAME DYTIONARY"
    ''' <summary>
    ''' Builds a candidate ID from XDataKey, a dot and the current day, month, year, hour, minute
    ''' and second, concatenated without padding, so its length varies. It then checks the candidate
    ''' against the NOD list. Only reads are done; the caller must store the result, for example
    ''' with WriteCartIDToNOD.
    ''' </summary>
    Friend Shared Function CartIDGenerate(ByRef trans As Transaction) As String
        Dim s As String
        s = XDataKey & "." & Now.Day & Now.Month & Now.Year & Now.Hour & Now.Minute & Now.Second
        ' Collision counter, starting at zero; it only grows while the candidate keeps matching
        ' stored IDs.
        Dim i As Integer

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor


        Dim dic As DBDictionary _
                = CType(trans.GetObject(ed.Document.Database.NamedObjectsDictionaryId,
                                     OpenMode.ForRead),
                        DBDictionary)

        'if already added to AutoCAD NOD 
        If dic.Contains(XDataKey) Then

            Dim Xrid As ObjectId

            Dim xrecNodItem As Xrecord

            Xrid = dic.GetAt(XDataKey)

            xrecNodItem = CType(trans.GetObject(Xrid, OpenMode.ForRead), Xrecord)

TryAgain:

            ' A list record with no data also has nothing to collide with, so control jumps
            ' straight to the return.
            If xrecNodItem.Data Is Nothing Then GoTo AAssign


            Dim rBuff As ResultBufferEnumerator = xrecNodItem.Data.GetEnumerator
            Do While rBuff.MoveNext()
                Dim TV As TypedValue = rBuff.Current
                'is there already a cart with the same id
                If TV.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) AndAlso TV.Value.ToString.Split("|")(0) = s Then
                    ' On a match a suffix is appended and the whole list is scanned again from its
                    ' first entry with a new enumerator. Because s keeps earlier suffixes,
                    ' repeated collisions turn base into base & "1", then base & "12", then base &
                    ' "123".
                    i += 1
                    s += i.ToString
                    GoTo TryAgain
                End If
            Loop
        End If

AAssign:
        Return s

    End Function

    ''' <summary>
    ''' Adds CartID, a full NOD entry whose first "|" field is the ID, to the NOD list. If no record
    ''' exists or it has no data, a one-entry list is written. If no entry shares CartID's ID,
    ''' CartID is appended. Otherwise the list is rebuilt with the matching entry replaced by
    ''' CartID.
    ''' </summary>
    Friend Shared Sub WriteCartIDToNOD(ByRef trans As Transaction, ByVal CartID As String, CivilDoc As CivilDocument)
        'open DBDictionary to write data
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim xrecNODItem As Xrecord
        Dim rbNODItem As ResultBuffer
        Dim rBuff As New ResultBuffer
        Dim tv As TypedValue

        Dim curDict As DBDictionary _
                    = CType(trans.GetObject(ed.Document.Database.NamedObjectsDictionaryId,
                                         OpenMode.ForWrite),
                            DBDictionary)
        'if XDataKey key is present
        If curDict.Contains(XDataKey) Then
            'read items from XType key in NOD 
            xrecNODItem = GetNODItems(trans)
            ' GetNODItems returns the record opened for write; it is not Nothing here because the
            ' key was just found.
            rbNODItem = xrecNODItem.Data
            'if isset List of Crt in NOD
            If Not rbNODItem Is Nothing Then
                'if cart is not yet added to NOD
                If Not IsNODHasValue(rbNODItem, CartID) Then
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), CartID)
                    rbNODItem.Add(tv)
                Else
                    Dim rBuff1 As ResultBufferEnumerator = rbNODItem.GetEnumerator
                    While rBuff1.MoveNext
                        Dim TV1 As TypedValue = rBuff1.Current
                        'cart id has found (in NOD list )
                        If TV1.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) Then
                            ' Both the stored entry and the new CartID are parsed with
                            ' GetDataFromNOD and compared by the parsed ID, not the raw text. Only
                            ' the matching entry is swapped for the new text, and every other cart
                            ' keeps its entry in its original position.
                            Dim CartTM As New CartogrammClass
                            CartTM.GetDataFromNOD(TV1.Value, CivilDoc, trans)
                            Dim Cart As New CartogrammClass
                            Cart.GetDataFromNOD(CartID, CivilDoc, trans)

                            If CartTM.ID = Cart.ID Then
                                'It has changed the original value to updated one
                                tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), CartID)
                                rBuff.Add(tv)
                            Else
                                rBuff.Add(TV1)
                            End If
                        Else
                            'Ohter items in RB (NOD REAL DATA) which need save
                            rBuff.Add(TV1)
                        End If

                    End While
                    ' The rebuilt buffer, in the original order, becomes the list that is written
                    ' back below.
                    rbNODItem = rBuff
                End If

            Else
                rbNODItem = New ResultBuffer
                tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), CartID)
                rbNODItem.Add(tv)
            End If
            ' Every path stores the list in a new Xrecord. SetAt replaces what the key held, and
            ' AddNewlyCreatedDBObject hands the record to the transaction, so the change lasts
            ' only if the caller commits.
            xrecNODItem = New Xrecord
            xrecNODItem.Data = rbNODItem
            curDict.SetAt(XDataKey, xrecNODItem)
            trans.AddNewlyCreatedDBObject(xrecNODItem, True)

        Else
            'first time when XTypeKey create NOD key is not present
            xrecNODItem = New Xrecord
            rbNODItem = New ResultBuffer
            tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), CartID)
            rbNODItem.Add(tv)
            xrecNODItem.Data = rbNODItem

            curDict.SetAt(XDataKey, xrecNODItem)
            xrecNODItem.Data = rbNODItem
            trans.AddNewlyCreatedDBObject(xrecNODItem, True)
        End If


    End Sub
    ''' <summary>
    ''' Rebuilds the NOD list without the cart whose parsed ID equals CartID. Each entry is loaded
    ''' with GetDataFromNOD to get that ID. Any exception is swallowed. If it is raised before
    ''' SetAt, the stored list is left exactly as it was.
    ''' </summary>
    Friend Shared Sub DeleteCartIDFromNOD(ByRef trans As Transaction, ByVal CartID As String, CivilDoc As CivilDocument)
        Try
            Dim newNODItems As New ResultBuffer
            Dim xrecNODItem As Xrecord
            Dim tv As TypedValue

            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor
            Dim cart As CartogrammClass

            Dim curDict As DBDictionary _
                        = CType(trans.GetObject(ed.Document.Database.NamedObjectsDictionaryId,
                                             OpenMode.ForWrite),
                                DBDictionary)
            If curDict.Contains(XDataKey) Then
                xrecNODItem = GetNODItems(trans)
                'read all items except of deleted cart name
                Dim cRbInNOD As ResultBufferEnumerator = xrecNODItem.Data.GetEnumerator
                Do While cRbInNOD.MoveNext

                    tv = cRbInNOD.Current
                    cart = New CartogrammClass
                    cart.GetDataFromNOD(tv.Value.ToString, CivilDoc, trans)
                    ' An entry whose loaded BoundaryOriginal reports IsNewObject is not copied
                    ' either. Such carts leave the list as well, not only the one named by CartID.
                    If Not cart.BoundaryOriginal.IsNewObject Then
                        ' CartID is matched against the parsed ID, so callers pass the bare ID
                        ' here rather than a full "|" entry as in WriteCartIDToNOD.
                        If Not cart.ID = CartID Then newNODItems.Add(tv)
                    End If

                Loop

                ' The filtered list replaces the old record under XDataKey; if every entry was
                ' dropped, the stored list is empty.
                xrecNODItem = New Xrecord
                xrecNODItem.Data = newNODItems

                curDict.SetAt(XDataKey, xrecNODItem)
                trans.AddNewlyCreatedDBObject(xrecNODItem, True)

            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' True when any code-1000 entry has the same text before its first "|" as CartID. For example,
    ''' entry "A|x" matches CartID "A|y" but not "AB". An empty buffer gives False.
    ''' </summary>
    Friend Shared Function IsNODHasValue(RB As ResultBuffer, ByVal CartID As String) As Boolean
        Dim cRb As ResultBufferEnumerator = RB.GetEnumerator
        While cRb.MoveNext
            Dim tv As TypedValue = cRb.Current
            If tv.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) AndAlso
                tv.Value.ToString.Split("|")(0) = CartID.ToString.Split(New Char() {"|"})(0) Then
                Return True
            End If
        End While
        Return False
    End Function

    ''' <summary>
    ''' Returns the NOD list record opened for write, or Nothing when XDataKey is absent. The
    ''' callers shown check Contains before calling. The NOD itself is also opened for write here.
    ''' </summary>
    Friend Shared Function GetNODItems(ByRef trans As Transaction) As Xrecord
        'open DBDictionary to write data
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim curDict As DBDictionary _
                    = CType(trans.GetObject(ed.Document.Database.NamedObjectsDictionaryId,
                                         OpenMode.ForWrite),
                            DBDictionary)
        'if already added to AutoCAD NOD 
        If curDict.Contains(XDataKey) Then

            Dim Xrid As ObjectId

            Xrid = curDict.GetAt(XDataKey)

            Return CType(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Always returns a CartogrammClass. It is filled from the first entry whose text before "|"
    ''' equals CartID exactly. If the key is missing, nothing matches or an exception occurs, the
    ''' object comes back as newly constructed, so callers cannot detect failure by checking for
    ''' Nothing.
    ''' </summary>
    Friend Shared Function ReadCartFromNOD(ByRef trans As Transaction, ByVal CartID As String, CivilDoc As CivilDocument) As CartogrammClass
        Dim CARTNOD As New CartogrammClass
        Try
            Dim tv As TypedValue
            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor

            Dim curDict As DBDictionary _
                        = CType(trans.GetObject(ed.Document.Database.NamedObjectsDictionaryId,
                                             OpenMode.ForWrite),
                                DBDictionary)

            If curDict.Contains(XDataKey) Then
                Dim NODRB As ResultBuffer = GetNODItems(trans).Data

                'find the item of the requested cart
                Dim cRbInNod As ResultBufferEnumerator = NODRB.GetEnumerator
                Do While cRbInNod.MoveNext

                    tv = cRbInNod.Current
                    ' No type code is checked here. Every entry's value text is split, and CartID
                    ' must be a bare ID because it is compared with the first field only.
                    If tv.Value.ToString.Split("|")(0) = CartID Then
                        CARTNOD.GetDataFromNOD(tv.Value.ToString, CivilDoc, trans)
                        Exit Do
                    End If
                Loop
            End If
        Catch ex As System.Exception

        End Try
        Return CARTNOD
    End Function

#End Region


#Region "XDICTIONARY IN XRECORD"

    ''' <summary>
    ''' Appends CartID to the entity's XDataKey record and creates the extension dictionary first
    ''' when it is missing. The call is idempotent: if an entry already equals CartID, nothing is
    ''' written. Exceptions are shown in a message box instead of being raised.
    ''' </summary>
    Friend Shared Sub WriteCartIDToEntity(ByRef ent As Entity, ByVal CartID As String, ByVal ColID As Integer,
                                                ByRef trans As Transaction, btr As Object)
        Dim xrecord As Xrecord
        Try
            Dim rb As ResultBuffer
            Dim tv As TypedValue

            Dim curDb As Database = ent.Database
            ' CreateExtensionDictionary and the dictionary writes below need the entity open for
            ' write, so a read-only open is upgraded first.
            If Not ent.IsWriteEnabled Then ent.UpgradeOpen()


            Dim edic As ObjectId = ent.ExtensionDictionary
            If edic.IsNull Then
                ' The dictionary must exist before the trans.GetObject calls that follow, which
                ' would fail on a null ObjectId.
                ent.CreateExtensionDictionary()
            End If
            ' The whole stored value is compared with CartID, not just a "|" field as in the NOD
            ' list.
            If IsEntityHasXData(ent, CartID, trans) Then Exit Sub

            Dim curDict As DBDictionary

            curDict = trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite)

            ' GetEntityXData never returns Nothing, so rb can be appended to directly. When the
            ' key is absent it starts as an empty list.
            rb = GetEntityXData(ent, trans, XDataKey)

            tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), CartID)
            rb.Add(tv)

            xrecord = New Xrecord
            xrecord.Data = rb
            curDict.SetAt(XDataKey, xrecord)

            trans.AddNewlyCreatedDBObject(xrecord, True)

        Catch ex As System.Exception
            MsgBox(ex.Message & vbLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Adds cart.ID once to the record under XDataKeyValue on the cart's BoundaryOriginal entity.
    ''' Nothing happens for a cart with WithOutBoundary set. If a code-1000 entry already equals
    ''' cart.ID, the Sub returns without writing.
    ''' </summary>
    Friend Shared Sub AppendBNDRToEntity(ByRef cart As CartogrammClass, ByRef trans As Transaction, XDataKeyValue As String)
        Dim Dict As DBDictionary
        Dim xrecord As Xrecord
        If Not cart.WithOutBoundary Then
            'open DBDictionary to write data
            Dim ent As Entity = cart.BoundaryOriginal
            If Not ent.IsWriteEnabled Then ent.UpgradeOpen()
            ' A null or erased extension dictionary is replaced before use, so the GetObject below
            ' always opens a live dictionary.
            If ent.ExtensionDictionary.IsNull = True Then ent.CreateExtensionDictionary()
            If ent.ExtensionDictionary.IsErased = True Then ent.CreateExtensionDictionary()
            ' ObjectId.GetObject opens through the database's top transaction, not through the
            ' trans parameter.
            Dict = ent.ExtensionDictionary.GetObject(OpenMode.ForWrite)
            'if key is already in the extension dictionary
            If Dict.Contains(XDataKeyValue) Then
                ' Key present: the existing entries are read, checked for cart.ID, and then stored
                ' again with cart.ID appended in a new record.
                xrecord = New Xrecord
                xrecord.Data = GetEntityXData(ent, trans, XDataKeyValue)
                'if has xdata
                Dim rb As ResultBuffer = xrecord.Data
                Dim tv As TypedValue
                If Not rb Is Nothing Then
                    Dim cRb As ResultBufferEnumerator = rb.GetEnumerator
                    While cRb.MoveNext
                        tv = cRb.Current
                        ' Ends the Sub early only on an entry that is an ID string (code 1000) and
                        ' whose value equals cart.ID. Otherwise cart.ID is appended.
                        If tv.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) AndAlso tv.Value.ToString = cart.ID Then
                            Exit Sub
                        End If
                    End While
                Else
                    rb = New ResultBuffer
                End If
                tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), cart.ID)
                rb.Add(tv)
                xrecord = New Xrecord
                xrecord.Data = rb
                Dict.SetAt(XDataKeyValue, xrecord)
                trans.AddNewlyCreatedDBObject(xrecord, True)
            Else
                ' Key absent: a new record holding only cart.ID is created under XDataKeyValue.
                xrecord = New Xrecord
                Dim rb As New ResultBuffer
                Dim tv As New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), cart.ID)
                rb.Add(tv)
                xrecord.Data = rb
                Dict.SetAt(XDataKeyValue, xrecord)
                trans.AddNewlyCreatedDBObject(xrecord, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes _cartid from the XDataKeyBndrOriginal entry of every LWPOLYLINE and 3DPOLYLINE in the
    ''' drawing; the IDs of other carts stay.
    ''' </summary>
    Friend Shared Sub ClearXDataBoundary(_cartid As String, _trans As Transaction)
        Dim Ent As Entity
        Dim selectionfilter As SelectionFilter
        Dim filtertype(0) As TypedValue

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor


        ' Only lightweight and 3D polylines are searched. Boundaries of other entity types keep
        ' their entries.
        Dim EntList As New List(Of String)
        EntList.Add("LWPOLYLINE")
        EntList.Add("3DPOLYLINE")

        ' Each type gets its own Try. An exception during one type's selection or loop ends only
        ' that type's pass, and entities already changed in it keep their changes within the
        ' transaction.
        For Each strEnt As String In EntList
            Try
                ' DxfCode.Start (group 0) filters by DXF entity name, so each SelectAll returns
                ' only the one type named in strEnt.
                filtertype(0) = New TypedValue(CInt(DxfCode.Start), strEnt)
                selectionfilter = New SelectionFilter(filtertype)
                Dim res As PromptSelectionResult = ed.SelectAll(selectionfilter)
                For Each obj As ObjectId In res.Value.GetObjectIds
                    ' Every matched polyline is opened for write, even one with no extension
                    ' dictionary or no boundary record.
                    Ent = CType(_trans.GetObject(obj, OpenMode.ForWrite), Entity)
                    If Not Ent.ExtensionDictionary.IsNull Then
                        Dim curDict As DBDictionary = _trans.GetObject(Ent.ExtensionDictionary, OpenMode.ForWrite)
                        ' DeleteCartIDFromBoundary checks again that the ID is present before
                        ' rewriting the record.
                        If curDict.Contains(XDataKeyBndrOriginal) Then DeleteCartIDFromBoundary(Ent, _cartid, _trans, XDataKeyBndrOriginal)
                    End If
                Next
            Catch ex As System.Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Removes every entry whose value text equals CartID from the record under DataKey, whatever
    ''' its type code. Nothing changes when ent is Nothing or has no extension dictionary. It also
    ''' stops when IsEntityHasBNDRORGXData finds no CartID; that check looks at the
    ''' original-boundary record, or else the boundary record, whatever DataKey is.
    ''' </summary>
    Friend Shared Sub DeleteCartIDFromBoundary(ByRef ent As Entity, ByVal CartID As String, ByRef trans As Transaction, DataKey As String)
        Dim xrecord As Xrecord
        Try
            Dim rb As ResultBuffer
            Dim rbNODItem As New ResultBuffer
            Dim tv As TypedValue
            If ent Is Nothing Then Exit Sub
            If ent.ExtensionDictionary.IsNull Then Exit Sub
            If Not IsEntityHasBNDRORGXData(ent, CartID, trans) Then Exit Sub

            Dim curDict As DBDictionary
            curDict = trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite)
            If curDict.Contains(DataKey) Then
                xrecord = New Xrecord
                xrecord.Data = GetEntityXData(ent, trans, DataKey)
                ' Entries are copied in order, skipping matches. For example, "A","B","A" with
                ' CartID "A" leaves only "B".
                Dim RBEN As ResultBufferEnumerator = xrecord.Data.GetEnumerator
                Do While RBEN.MoveNext
                    tv = RBEN.Current
                    If tv.Value.ToString <> CartID Then
                        rbNODItem.Add(tv)
                    End If
                Loop
                ' The filtered list replaces the old record under DataKey; it may be empty.
                xrecord = New Xrecord
                xrecord.Data = rbNODItem

                curDict.SetAt(DataKey, xrecord)
                trans.AddNewlyCreatedDBObject(xrecord, True)

            End If

        Catch ex As System.Exception
            MsgBox(ex.Message & vbLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every entry equal to CartID from the surface's record under DataKey, keeping the
    ''' rest in order. The presence check is IsSurfHasXData, which looks under XDataKey. Exceptions
    ''' are shown in a message box.
    ''' </summary>
    Friend Shared Sub DeleteCartIDFromSurf(ByRef surf As TinSurface, ByVal CartID As String, ByRef trans As Transaction, DataKey As String)
        Dim xrecord As Xrecord
        Try
            Dim rb As ResultBuffer
            Dim rbNODItem As New ResultBuffer
            Dim tv As TypedValue
            If surf Is Nothing Then Exit Sub
            If surf.ExtensionDictionary.IsNull Then Exit Sub
            If Not IsSurfHasXData(surf, CartID, trans) Then Exit Sub

            Dim curDict As DBDictionary
            curDict = trans.GetObject(surf.ExtensionDictionary, OpenMode.ForWrite)
            If curDict.Contains(DataKey) Then
                xrecord = New Xrecord
                xrecord.Data = GetSurfXData(surf, trans, DataKey)
                Dim RBEN As ResultBufferEnumerator = xrecord.Data.GetEnumerator
                Do While RBEN.MoveNext
                    tv = RBEN.Current
                    If tv.Value.ToString <> CartID Then
                        rbNODItem.Add(tv)
                    End If
                Loop
                xrecord = New Xrecord
                xrecord.Data = rbNODItem

                curDict.SetAt(DataKey, xrecord)
                trans.AddNewlyCreatedDBObject(xrecord, True)

            End If

        Catch ex As System.Exception
            MsgBox(ex.Message & vbLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' True when any entry of the surface's XDataKey record has a value equal to XDataValue,
    ''' whatever its type code. An erased or null extension dictionary, or a missing key, gives
    ''' False.
    ''' </summary>
    Friend Shared Function IsSurfHasXData(ByRef surf As TinSurface, ByVal XDataValue As String, ByRef trans As Transaction) As Boolean
        If surf.ExtensionDictionary.IsErased = True Then Return False
        If surf.ExtensionDictionary.IsNull = True Then Return False
        Dim surfEDic As DBDictionary
        surfEDic = DirectCast(trans.GetObject(surf.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)

        'if key is already in the extension dictionary
        If surfEDic.Contains(XDataKey) Then

            Dim Xrid As ObjectId
            Xrid = surfEDic.GetAt(XDataKey)
            Dim xrecord As Xrecord
            xrecord = DirectCast(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)

            Dim RBEN As ResultBufferEnumerator = xrecord.Data.GetEnumerator
            Do While RBEN.MoveNext
                If RBEN.Current.Value = XDataValue Then
                    Return True
                End If
            Loop
        End If

        Return False

    End Function
    ''' <summary>
    ''' True when any entry of the entity's XDataKey record equals XDataValue, whatever its type
    ''' code. It is False for an erased or null extension dictionary, a missing key or a record
    ''' without data.
    ''' </summary>
    Friend Shared Function IsEntityHasXData(ByRef ent As Entity, ByVal XDataValue As String, ByRef trans As Transaction) As Boolean
        If ent.ExtensionDictionary.IsErased = True Then Return False
        If ent.ExtensionDictionary.IsNull = True Then Return False
        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        'if key is already in the extension dictionary
        If entEDic.Contains(XDataKey) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(XDataKey)
            Dim xrecord As Xrecord
            xrecord = DirectCast(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)
            If Not xrecord.Data Is Nothing Then
                Dim RBEN As ResultBufferEnumerator = xrecord.Data.GetEnumerator
                Do While RBEN.MoveNext
                    If RBEN.Current.Value = XDataValue Then
                        Return True
                    End If
                Loop
            End If
        End If

        Return False

    End Function
    ''' <summary>
    ''' Runs the search when either boundary key exists, in the XDataKeyBndrOriginal entry or,
    ''' without it, the XDataKeyBndr entry. A record without data holds nothing.
    ''' </summary>
    Friend Shared Function IsEntityHasBNDRORGXData(ByRef ent As Entity, ByVal XDataValue As String, ByRef trans As Transaction) As Boolean
        If ent.ExtensionDictionary.IsErased = True Then Return False
        If ent.ExtensionDictionary.IsNull = True Then Return False

        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        'if key is already in the extension dictionary
        If entEDic.Contains(XDataKeyBndrOriginal) Or entEDic.Contains(XDataKeyBndr) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(If(entEDic.Contains(XDataKeyBndrOriginal), XDataKeyBndrOriginal, XDataKeyBndr))
            Dim RB As ResultBuffer = CType(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord).Data
            If RB Is Nothing Then Return False
            Dim RBEN As ResultBufferEnumerator = RB.GetEnumerator
            Do While RBEN.MoveNext
                If RBEN.Current.Value = XDataValue Then
                    Return True
                End If
            Loop
        End If

        Return False

    End Function
    ''' <summary>
    ''' True when XDataValue appears in the entity's splitter Xrecord. A record emptied by
    ''' UpdateSplitterXData has no data and holds nothing.
    ''' </summary>
    Friend Shared Function IsEntityHasSPLITTER(ByRef ent As Entity, ByVal XDataValue As String, ByRef trans As Transaction) As Boolean
        If ent.ExtensionDictionary.IsErased = True Then Return False
        If ent.ExtensionDictionary.IsNull = True Then Return False
        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        'if key is already in the extension dictionary
        If entEDic.Contains(XDataKeySplitter) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(XDataKeySplitter)
            Dim RB As ResultBuffer = CType(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord).Data
            If RB Is Nothing Then Return False
            Dim RBEN As ResultBufferEnumerator = RB.GetEnumerator
            Do While RBEN.MoveNext
                If RBEN.Current.Value = XDataValue Then
                    Return True
                End If
            Loop
        End If

        Return False
    End Function
    ''' <summary>
    ''' Tests only for the presence of an XDataKey entry. A record that holds no IDs still counts as
    ''' True.
    ''' </summary>
    Friend Shared Function IsEntityHasXKey(ByRef ent As Entity, ByRef trans As Transaction) As Boolean

        If ent.ExtensionDictionary.IsErased = True Then Return False
        If ent.ExtensionDictionary.IsNull = True Then Return False
        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        If entEDic.Contains(XDataKey) Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Returns the Data of the record under key, or a new empty buffer when the extension
    ''' dictionary is null or erased, the key is absent or the record has no data. Callers can
    ''' therefore enumerate and append without a Nothing check, then store the result in a new
    ''' Xrecord themselves.
    ''' </summary>
    Friend Shared Function GetEntityXData(ByRef ent As Entity, ByRef trans As Transaction, ByVal key As String) As ResultBuffer
        Dim entEDic As DBDictionary
        If ent.ExtensionDictionary.IsNull Then Return New ResultBuffer
        If ent.ExtensionDictionary.IsErased Then Return New ResultBuffer
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        'if key is already in the extension dictionary
        If entEDic.Contains(key) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(key)
            Dim xrecord As Xrecord
            xrecord = DirectCast(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)
            If xrecord.Data Is Nothing Then
                Return New ResultBuffer
            Else
                Return xrecord.Data
            End If

        End If
        Return New ResultBuffer
    End Function
    ''' <summary>
    ''' Does the same lookup as GetEntityXData but for a TinSurface. It returns a new empty buffer
    ''' in every case where no stored data exists.
    ''' </summary>
    Friend Shared Function GetSurfXData(ByRef surf As TinSurface, ByRef trans As Transaction, ByVal key As String) As ResultBuffer
        Dim surfEDic As DBDictionary
        If surf.ExtensionDictionary.IsNull Then Return New ResultBuffer
        If surf.ExtensionDictionary.IsErased Then Return New ResultBuffer
        surfEDic = DirectCast(trans.GetObject(surf.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        'if key is already in the extension dictionary
        If surfEDic.Contains(key) Then

            Dim Xrid As ObjectId
            Xrid = surfEDic.GetAt(key)
            Dim xrecord As Xrecord
            xrecord = DirectCast(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)
            If xrecord.Data Is Nothing Then
                Return New ResultBuffer
            Else
                Return xrecord.Data
            End If

        End If
        Return New ResultBuffer
    End Function

    ''' <summary>
    ''' Lists the values stored under XDataKey that are ID strings (code 1000). If an error occurs,
    ''' the values gathered so far are returned instead of raising.
    ''' </summary>
    Friend Shared Function GetEntityXDataValue(ByRef ent As Entity, ByRef trans As Transaction) As List(Of String)
        Dim Val As New List(Of String)
        If ent.ExtensionDictionary.IsErased Then Return Val
        If ent.ExtensionDictionary.IsNull Then Return Val
        Try
            Dim entEDic As DBDictionary
            entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            If entEDic.Contains(XDataKey) Then

                Dim Xrid As ObjectId
                Xrid = entEDic.GetAt(XDataKey)
                ' If the record has no data, calling GetEnumerator on it throws. The Catch then
                ' returns the list, which is still empty at that point.
                Dim RBEN As ResultBufferEnumerator = CType(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord).Data.GetEnumerator
                Do While RBEN.MoveNext
                    Dim TV As TypedValue = RBEN.Current
                    If TV.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) Then Val.Add(TV.Value.ToString)
                Loop
            End If
        Catch ex As System.Exception
            Return Val
        End Try
        Return Val
    End Function

    ''' <summary>
    ''' Lists the code-1000 strings under XDataKeyBndr in stored order. It returns an empty list
    ''' when the extension dictionary is erased or null or the key is absent. Unlike
    ''' GetEntityXDataValue, exceptions reach the caller.
    ''' </summary>
    Friend Shared Function GetEntityXDataValueBNDR(ByRef ent As Entity, ByRef trans As Transaction) As List(Of String)
        Dim Val As New List(Of String)
        If ent.ExtensionDictionary.IsErased Then Return New List(Of String)
        If ent.ExtensionDictionary.IsNull Then Return Val
        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        If entEDic.Contains(XDataKeyBndr) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(XDataKeyBndr)
            Dim RBEN As ResultBufferEnumerator = CType(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord).Data.GetEnumerator
            Do While RBEN.MoveNext
                Dim TV As TypedValue = RBEN.Current
                If TV.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) Then Val.Add(TV.Value.ToString)
            Loop
        End If
        Return Val
    End Function
    ''' <summary>
    ''' Lists the code-1000 strings under XDataKeyBndrOriginal in stored order. An erased or null
    ''' dictionary, a missing key or a record without data gives an empty list.
    ''' </summary>
    Friend Shared Function GetEntityXDataValueBNDRORIG(ByRef ent As Entity, ByRef trans As Transaction) As List(Of String)
        Dim Val As New List(Of String)
        If ent.ExtensionDictionary.IsErased Then Return New List(Of String)
        If ent.ExtensionDictionary.IsNull Then Return Val
        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        If entEDic.Contains(XDataKeyBndrOriginal) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(XDataKeyBndrOriginal)
            Dim xrecord As Xrecord
            xrecord = DirectCast(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)
            If Not xrecord.Data Is Nothing Then
                Dim RBEN As ResultBufferEnumerator = xrecord.Data.GetEnumerator
                Do While RBEN.MoveNext
                    Dim TV As TypedValue = RBEN.Current
                    If TV.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) Then Val.Add(TV.Value.ToString)
                Loop
            End If
        End If
        Return Val
    End Function
    ''' <summary>
    ''' Lists the code-1000 strings in the splitter record in stored order. An erased or null
    ''' dictionary, a missing key or a record emptied by UpdateSplitterXData gives an empty list.
    ''' </summary>
    Friend Shared Function GetEntityXDataValueSPLITTERS(ByRef ent As Entity, ByRef trans As Transaction) As List(Of String)
        Dim Val As New List(Of String)
        If ent.ExtensionDictionary.IsErased Then Return New List(Of String)
        If ent.ExtensionDictionary.IsNull Then Return Val
        Dim entEDic As DBDictionary
        entEDic = DirectCast(trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
        If entEDic.Contains(XDataKeySplitter) Then

            Dim Xrid As ObjectId
            Xrid = entEDic.GetAt(XDataKeySplitter)
            Dim xrecord As Xrecord
            xrecord = DirectCast(trans.GetObject(Xrid, OpenMode.ForWrite), Xrecord)
            If Not xrecord.Data Is Nothing Then
                Dim RBEN As ResultBufferEnumerator = xrecord.Data.GetEnumerator
                Do While RBEN.MoveNext
                    Dim TV As TypedValue = RBEN.Current
                    If TV.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) Then Val.Add(TV.Value.ToString)
                Loop
            End If
        End If
        Return Val
    End Function

#End Region

#Region "SPLIETR XDATA"

    ''' <summary>
    ''' Scans the drawing for lines, lightweight polylines, alignments and feature lines. Each one
    ''' whose splitter record contains Cart.ID is added to the matching list in Cart.Splitters.
    ''' Existing list contents are kept, and the new entities are added after them.
    ''' </summary>
    Friend Shared Sub GetSplitters(ByRef Cart As CartogrammClass, ByRef trans As Transaction)
        Dim selectionfilter As SelectionFilter
        Dim filtertype(0) As TypedValue
        Dim Pl As Polyline

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim EntList As New List(Of String)
        EntList.Add("LINE")
        EntList.Add("LWPOLYLINE")
        EntList.Add("AECC_ALIGNMENT")
        EntList.Add("AECC_FEATURE_LINE")

        For Each strEnt As String In EntList
            Try
                ' The DXF names select one entity class per pass. AECC_ALIGNMENT and
                ' AECC_FEATURE_LINE are the Civil 3D alignment and feature line objects.
                filtertype(0) = New TypedValue(CInt(DxfCode.Start), strEnt)
                selectionfilter = New SelectionFilter(filtertype)
                Dim res As PromptSelectionResult = ed.SelectAll(selectionfilter)
                ' When nothing of this type is selected, Value is Nothing and the type is skipped.
                If Not res.Value Is Nothing Then
                    Dim ent As Entity
                    For Each obj As ObjectId In res.Value.GetObjectIds
                        ent = CType(trans.GetObject(obj, OpenMode.ForWrite), Entity)
                        ' An entity without an extension dictionary cannot hold a splitter record,
                        ' so it is skipped before the lookup.
                        If Not ent.ExtensionDictionary.IsNull Then
                            If IsEntityHasSPLITTER(ent, Cart.ID, trans) Then


                                ' The cast is chosen by the DXF name used in the filter, so each
                                ' entity lands in the list for its own type.
                                Select Case strEnt
                                    Case "LINE"
                                        Cart.Splitters.Lines.Add(CType(ent, Autodesk.AutoCAD.DatabaseServices.Line))
                                    Case "LWPOLYLINE"
                                        Cart.Splitters.Polylines.Add(CType(ent, Polyline))
                                    Case "AECC_ALIGNMENT"
                                        Cart.Splitters.Alignments.Add(CType(ent, Alignment))
                                    Case "AECC_FEATURE_LINE"
                                        Cart.Splitters.FeatureLines.Add(CType(ent, FeatureLine))
                                End Select

                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Works in two passes. The first strips Cart.ID from the splitter record of every line,
    ''' polyline, alignment and feature line that holds it. The second appends Cart.ID to each
    ''' entity in Cart.Splitters. Because removal runs first, an entity dropped from the lists loses
    ''' the ID, and a listed one ends with exactly one copy. For example, a line holding "A","A","B"
    ''' that is still listed for cart "A" ends with "B","A".
    ''' </summary>
    Friend Shared Sub UpdateSplitterXData(Cart As CartogrammClass, ByRef trans As Transaction)


        Dim curDict As DBDictionary
        Dim xrecord As New Xrecord
        Dim rb2TY As New Xrecord
        Dim rb As New ResultBuffer
        Dim rb1 As New ResultBuffer
        Dim rbTY As New ResultBuffer

        Dim selectionfilter As SelectionFilter
        Dim filtertype(0) As TypedValue
        Dim tv As TypedValue

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim EntList As New List(Of String)
        EntList.Add("LINE")
        EntList.Add("LWPOLYLINE")
        EntList.Add("AECC_ALIGNMENT")
        EntList.Add("AECC_FEATURE_LINE")

        For Each strEnt As String In EntList
            Try
                filtertype(0) = New TypedValue(CInt(DxfCode.Start), strEnt)
                selectionfilter = New SelectionFilter(filtertype)
                Dim res As PromptSelectionResult = ed.SelectAll(selectionfilter)
                If Not res.Value Is Nothing Then
                    Dim ent As Entity
                    For Each obj As ObjectId In res.Value.GetObjectIds
                        ent = CType(trans.GetObject(obj, OpenMode.ForWrite), Entity)

                        Dim ObjectEDic As ObjectId = ent.ExtensionDictionary

                        If Not ObjectEDic.IsNull Then
                            ' Only entities whose splitter record already holds Cart.ID are
                            ' rewritten in the first pass.
                            If IsEntityHasSPLITTER(ent, Cart.ID, trans) Then
                                curDict = trans.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite)
                                If curDict.Contains(XDataKeySplitter) Then
                                    xrecord = New Xrecord
                                    xrecord.Data = GetEntityXData(ent, trans, XDataKeySplitter)
                                    rb = xrecord.Data
                                    rb1 = New ResultBuffer
                                    Dim RBEN As ResultBufferEnumerator = rb.GetEnumerator
                                    Do While RBEN.MoveNext
                                        tv = RBEN.Current
                                        ' Removal compares the whole value text with Cart.ID,
                                        ' whatever the type code, so all copies go.
                                        If tv.Value.ToString <> Cart.ID Then
                                            rb1.Add(tv)
                                        End If
                                    Loop
                                    ' The remaining entries, possibly none, are stored in a new
                                    ' record under the splitter key.
                                    xrecord = New Xrecord
                                    xrecord.Data = rb1
                                    curDict.SetAt(XDataKeySplitter, xrecord)
                                    trans.AddNewlyCreatedDBObject(xrecord, True)
                                End If
                                curDict.SetAt(XDataKeySplitter, xrecord)
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
            End Try
        Next

        ' Second pass for polylines. Each entity has its own Try, so one failure skips only that
        ' entity. A missing extension dictionary is created first.
        For Each pl As Polyline In Cart.Splitters.Polylines
            Try
                If Not pl.IsWriteEnabled Then pl.UpgradeOpen()
                Dim EDic As ObjectId = pl.ExtensionDictionary
                If EDic.IsNull Then pl.CreateExtensionDictionary()
                EDic = pl.ExtensionDictionary
                ' ObjectId.GetObject opens through the database's top transaction rather than the
                ' trans parameter.
                curDict = EDic.GetObject(OpenMode.ForWrite)
                If curDict.Contains(XDataKeySplitter) Then
                    xrecord = New Xrecord
                    ' The buffer returned holds whatever the first pass left, so Cart.ID is
                    ' appended after the other carts' entries.
                    xrecord.Data = GetEntityXData(pl, trans, XDataKeySplitter)
                    rb = xrecord.Data
                    'if has xdata
                    If rb Is Nothing Then rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord = New Xrecord
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                Else
                    ' No splitter key yet: the record starts with Cart.ID alone.
                    xrecord = New Xrecord
                    rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                End If
            Catch ex As System.Exception

            End Try
        Next
        ' Lines follow the same steps as the polylines above: upgrade, ensure a dictionary, then
        ' append Cart.ID or start a new one-entry record.
        For Each line As Autodesk.AutoCAD.DatabaseServices.Line In Cart.Splitters.Lines
            Try
                If Not line.IsWriteEnabled Then line.UpgradeOpen()
                Dim EDic As ObjectId = line.ExtensionDictionary
                If EDic.IsNull Then line.CreateExtensionDictionary()
                EDic = line.ExtensionDictionary
                curDict = EDic.GetObject(OpenMode.ForWrite)
                If curDict.Contains(XDataKeySplitter) Then
                    xrecord = New Xrecord
                    xrecord.Data = GetEntityXData(line, trans, XDataKeySplitter)
                    rb = xrecord.Data
                    'if has xdata
                    If rb Is Nothing Then rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord = New Xrecord
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                Else
                    xrecord = New Xrecord
                    rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                End If
            Catch ex As System.Exception

            End Try
        Next
        ' Alignments follow the same append-or-create steps, each in its own Try.
        For Each ALIGN As Alignment In Cart.Splitters.Alignments
            Try
                If Not ALIGN.IsWriteEnabled Then ALIGN.UpgradeOpen()
                Dim EDic As ObjectId = ALIGN.ExtensionDictionary
                If EDic.IsNull Then ALIGN.CreateExtensionDictionary()
                EDic = ALIGN.ExtensionDictionary
                curDict = EDic.GetObject(OpenMode.ForWrite)
                If curDict.Contains(XDataKeySplitter) Then
                    xrecord = New Xrecord
                    xrecord.Data = GetEntityXData(ALIGN, trans, XDataKeySplitter)
                    rb = xrecord.Data
                    'if has xdata
                    If rb Is Nothing Then rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord = New Xrecord
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                Else
                    xrecord = New Xrecord
                    rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                End If
            Catch ex As System.Exception

            End Try
        Next
        ' Feature lines follow the same append-or-create steps. This is the last of the four lists
        ' in Cart.Splitters.
        For Each featureLine As FeatureLine In Cart.Splitters.FeatureLines
            Try
                If Not featureLine.IsWriteEnabled Then featureLine.UpgradeOpen()
                Dim EDic As ObjectId = featureLine.ExtensionDictionary
                If EDic.IsNull Then featureLine.CreateExtensionDictionary()
                EDic = featureLine.ExtensionDictionary
                curDict = EDic.GetObject(OpenMode.ForWrite)
                If curDict.Contains(XDataKeySplitter) Then
                    xrecord = New Xrecord
                    xrecord.Data = GetEntityXData(featureLine, trans, XDataKeySplitter)
                    rb = xrecord.Data
                    'if has xdata
                    If rb Is Nothing Then rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord = New Xrecord
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                Else
                    xrecord = New Xrecord
                    rb = New ResultBuffer
                    tv = New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), Cart.ID)
                    rb.Add(tv)
                    xrecord.Data = rb
                    curDict.SetAt(XDataKeySplitter, xrecord)
                    trans.AddNewlyCreatedDBObject(xrecord, True)
                End If
            Catch ex As System.Exception

            End Try
        Next

    End Sub

#End Region

End Class
