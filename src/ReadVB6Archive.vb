' Reads a binary archive written by VB6 code and rebuilds the plan's object collections from it.
' BuildObjectsFromVB6ArchiveFile opens the file and walks seven collections in a fixed order. Each
' collection starts with a typed count, and each item starts with an array header; the item is
' then handed to its own ReadVB6Properties. The GetProperty overloads and ReadAccountInstructions
' let other code in the assembly read one typed value, or an account's nested instruction sets,
' from the same open file. All reads go through FileGet on one file number with no record
' position, so calls must follow the file's byte order exactly. A second group of readers prints
' an archive's contents to debug output instead of building objects.
Option Strict Off
Option Explicit On 
Imports System.IO
Imports System.Text
Module ReadVB6Archive
    ''' <summary>
    ''' Path of the archive being read. It is set before the file is opened so that every mismatch
    ''' exception can name the file.
    ''' </summary>
    Friend FilePathName As String = ""
    ''' <summary>
    ''' Count of bytes consumed since the file was opened. Each reader adds the size of what it just
    ''' read. FileGet itself reads sequentially and never uses this value; it only supplies the hex
    ''' offset in error messages.
    ''' </summary>
    Friend FilePosition As Int32
    ''' <summary>
    ''' Each numbered group of major, minor and revision constants is the upper end of one format
    ''' level used by ObjectsAreSpecification. The groups must stay in ascending order, because that
    ''' function tests them from the first group to the last.
    ''' </summary>
    Public Const OBJECTMAJOR1 As Short = 1
    Public Const OBJECTMINOR1 As Short = 0
    Public Const OBJECTREVISION1 As Short = 118
    Public Const OBJECTMAJOR2 As Short = 1
    Public Const OBJECTMINOR2 As Short = 0
    Public Const OBJECTREVISION2 As Short = 119
    Public Const OBJECTMAJOR3 As Short = 1
    Public Const OBJECTMINOR3 As Short = 0
    Public Const OBJECTREVISION3 As Short = 120
    '-previously-
    Public Const OBJECTMAJOR4 As Short = 2
    Public Const OBJECTMINOR4 As Short = 0
    Public Const OBJECTREVISION4 As Short = 18
    Public Const OBJECTMAJOR5 As Short = 2
    Public Const OBJECTMINOR5 As Short = 0
    Public Const OBJECTREVISION5 As Short = 19
    Public Const OBJECTMAJOR6 As Short = 2
    Public Const OBJECTMINOR6 As Short = 0
    Public Const OBJECTREVISION6 As Short = 20
    '-previously-
    Public Const OBJECTMAJOR7 As Short = 2
    Public Const OBJECTMINOR7 As Short = 0
    Public Const OBJECTREVISION7 As Short = 30
    '-previously-
    Public Const OBJECTMAJOR8 As Short = 2
    Public Const OBJECTMINOR8 As Short = 0
    Public Const OBJECTREVISION8 As Short = 35
    '-previously-
    Public Const OBJECTMAJOR9 As Short = 2
    Public Const OBJECTMINOR9 As Short = 0
    Public Const OBJECTREVISION9 As Short = 38
    '-previously-
    Public Const OBJECTMAJOR10 As Short = 2
    Public Const OBJECTMINOR10 As Short = 0
    Public Const OBJECTREVISION10 As Short = 41
    '-previously-
    Public Const OBJECTMAJOR11 As Short = 2
    Public Const OBJECTMINOR11 As Short = 0
    Public Const OBJECTREVISION11 As Short = 42
    Public Const OBJECTMAJOR12 As Short = 2
    Public Const OBJECTMINOR12 As Short = 0
    Public Const OBJECTREVISION12 As Short = 44
    '-previously-
    Public Const OBJECTMAJOR13 As Short = 2
    Public Const OBJECTMINOR13 As Short = 0
    Public Const OBJECTREVISION13 As Short = 46
    '-added individual growth rate to Assets,Ins,IRAs,Pensions--+17
    '   beginner's level fields & controls
    Public Const OBJECTMAJOR14 As Short = 2
    Public Const OBJECTMINOR14 As Short = 0
    Public Const OBJECTREVISION14 As Short = 53
    Public Const OBJECTMAJOR15 As Short = 2
    Public Const OBJECTMINOR15 As Short = 0
    Public Const OBJECTREVISION15 As Short = 58
    '-added SpendingLifeExpectances to Plan, example=58
    Friend Enum VB6VariantType
        ''' <summary>
        ''' These values match VB6's VarType codes. In the archive, a 4-byte word of 8192 or more
        ''' marks an array header, and any smaller word starts a property header whose 2-byte type
        ''' is one of these codes.
        ''' </summary>
        vbEmpty = 0
        vbNull = 1
        vbInteger = 2
        vbLong = 3
        vbSingle = 4
        vbDouble = 5
        vbCurrency = 6
        vbDate = 7
        vbString = 8
        vbObject = 9
        vbError = 10
        vbBoolean = 11
        vbVariant = 12
        vbByte = 17
        vbUserDefinedType = 36
        vbArray = 8192
    End Enum
    ''' <summary>
    ''' Returns the number of the first group whose version is greater than or equal to the given
    ''' version, comparing major, then minor, then revision. For example, 2.0.40 is newer than group
    ''' 9 (2.0.38) but not newer than group 10 (2.0.41), so the result is 10. A version newer than
    ''' every group, such as 3.0.0, falls through all the tests and keeps the last assignment, 15.
    ''' The arguments are ByRef but are never changed.
    ''' </summary>
    Public Function ObjectsAreSpecification(ByRef VersionMajor As Short, ByRef VersionMinor As Short, ByRef VersionRevision As Short) As Short
        'test if Object's version was the creator
        ObjectsAreSpecification = 1
        If VersionMajor < OBJECTMAJOR1 Then Exit Function
        If VersionMajor = OBJECTMAJOR1 And VersionMinor < OBJECTMINOR1 Then Exit Function
        If VersionMajor = OBJECTMAJOR1 And VersionMinor = OBJECTMINOR1 And VersionRevision <= OBJECTREVISION1 Then Exit Function
        'test if SpecificationBAK01 was the creator
        ObjectsAreSpecification = 2
        If VersionMajor < OBJECTMAJOR2 Then Exit Function
        If VersionMajor = OBJECTMAJOR2 And VersionMinor < OBJECTMINOR2 Then Exit Function
        If VersionMajor = OBJECTMAJOR2 And VersionMinor = OBJECTMINOR2 And VersionRevision <= OBJECTREVISION2 Then Exit Function
        'test if SpecificationBAK02 was the creator
        ObjectsAreSpecification = 3
        If VersionMajor < OBJECTMAJOR3 Then Exit Function
        If VersionMajor = OBJECTMAJOR3 And VersionMinor < OBJECTMINOR3 Then Exit Function
        If VersionMajor = OBJECTMAJOR3 And VersionMinor = OBJECTMINOR3 And VersionRevision <= OBJECTREVISION3 Then Exit Function
        'test if SpecificationV2.0.0.18 was the creator
        ObjectsAreSpecification = 4
        If VersionMajor < OBJECTMAJOR4 Then Exit Function
        If VersionMajor = OBJECTMAJOR4 And VersionMinor < OBJECTMINOR4 Then Exit Function
        If VersionMajor = OBJECTMAJOR4 And VersionMinor = OBJECTMINOR4 And VersionRevision <= OBJECTREVISION4 Then Exit Function
        'test if SpecificationV2.0.0.19 was the creator
        ObjectsAreSpecification = 5
        If VersionMajor < OBJECTMAJOR5 Then Exit Function
        If VersionMajor = OBJECTMAJOR5 And VersionMinor < OBJECTMINOR5 Then Exit Function
        If VersionMajor = OBJECTMAJOR5 And VersionMinor = OBJECTMINOR5 And VersionRevision <= OBJECTREVISION5 Then Exit Function
        'test if SpecificationV2.0.0.20 was the creator
        ObjectsAreSpecification = 6
        If VersionMajor < OBJECTMAJOR6 Then Exit Function
        If VersionMajor = OBJECTMAJOR6 And VersionMinor < OBJECTMINOR6 Then Exit Function
        If VersionMajor = OBJECTMAJOR6 And VersionMinor = OBJECTMINOR6 And VersionRevision <= OBJECTREVISION6 Then Exit Function
        'test if SpecificationV2.0.0.30 was the creator
        ObjectsAreSpecification = 7
        If VersionMajor < OBJECTMAJOR7 Then Exit Function
        If VersionMajor = OBJECTMAJOR7 And VersionMinor < OBJECTMINOR7 Then Exit Function
        If VersionMajor = OBJECTMAJOR7 And VersionMinor = OBJECTMINOR7 And VersionRevision <= OBJECTREVISION7 Then Exit Function
        'test if SpecificationV2.0.0.35 was the creator
        ObjectsAreSpecification = 8
        If VersionMajor < OBJECTMAJOR8 Then Exit Function
        If VersionMajor = OBJECTMAJOR8 And VersionMinor < OBJECTMINOR8 Then Exit Function
        If VersionMajor = OBJECTMAJOR8 And VersionMinor = OBJECTMINOR8 And VersionRevision <= OBJECTREVISION8 Then Exit Function
        'test if SpecificationV2.0.0.38 was the creator
        ObjectsAreSpecification = 9
        If VersionMajor < OBJECTMAJOR9 Then Exit Function
        If VersionMajor = OBJECTMAJOR9 And VersionMinor < OBJECTMINOR9 Then Exit Function
        If VersionMajor = OBJECTMAJOR9 And VersionMinor = OBJECTMINOR9 And VersionRevision <= OBJECTREVISION9 Then Exit Function
        'test if SpecificationV2.0.0.41 was the creator
        ObjectsAreSpecification = 10
        If VersionMajor < OBJECTMAJOR10 Then Exit Function
        If VersionMajor = OBJECTMAJOR10 And VersionMinor < OBJECTMINOR10 Then Exit Function
        If VersionMajor = OBJECTMAJOR10 And VersionMinor = OBJECTMINOR10 And VersionRevision <= OBJECTREVISION10 Then Exit Function
        'test if SpecificationV2.0.0.42 was the creator
        ObjectsAreSpecification = 11
        If VersionMajor < OBJECTMAJOR11 Then Exit Function
        If VersionMajor = OBJECTMAJOR11 And VersionMinor < OBJECTMINOR11 Then Exit Function
        If VersionMajor = OBJECTMAJOR11 And VersionMinor = OBJECTMINOR11 And VersionRevision <= OBJECTREVISION11 Then Exit Function
        'test if SpecificationV2.0.0.44 was the creator
        ObjectsAreSpecification = 12
        If VersionMajor < OBJECTMAJOR12 Then Exit Function
        If VersionMajor = OBJECTMAJOR12 And VersionMinor < OBJECTMINOR12 Then Exit Function
        If VersionMajor = OBJECTMAJOR12 And VersionMinor = OBJECTMINOR12 And VersionRevision <= OBJECTREVISION12 Then Exit Function
        'test if SpecificationV2.0.0.46 was the creator
        ObjectsAreSpecification = 13
        If VersionMajor < OBJECTMAJOR13 Then Exit Function
        If VersionMajor = OBJECTMAJOR13 And VersionMinor < OBJECTMINOR13 Then Exit Function
        If VersionMajor = OBJECTMAJOR13 And VersionMinor = OBJECTMINOR13 And VersionRevision <= OBJECTREVISION13 Then Exit Function
        'test if SpecificationV2.0.0.53 was the creator
        ObjectsAreSpecification = 14
        If VersionMajor < OBJECTMAJOR14 Then Exit Function
        If VersionMajor = OBJECTMAJOR14 And VersionMinor < OBJECTMINOR14 Then Exit Function
        If VersionMajor = OBJECTMAJOR14 And VersionMinor = OBJECTMINOR14 And VersionRevision <= OBJECTREVISION14 Then Exit Function
        'test if SpecificationV2.0.0.58 was the creator
        ObjectsAreSpecification = 15
        If VersionMajor < OBJECTMAJOR15 Then Exit Function
        If VersionMajor = OBJECTMAJOR15 And VersionMinor < OBJECTMINOR15 Then Exit Function
        If VersionMajor = OBJECTMAJOR15 And VersionMinor = OBJECTMINOR15 And VersionRevision <= OBJECTREVISION15 Then Exit Function

    End Function
    ''' <summary>
    ''' Returns True only when FileOpen succeeds. On any exception it shows a message box and
    ''' returns False, the default Boolean result, so the caller must not use fileNumber.
    ''' FilePosition is reset here because each archive is counted from its first byte.
    ''' </summary>
    Private Function OpenVB6ArchiveFile(ByVal FileName As String, ByRef fileNumber As Int32) As Boolean
        Try
            FilePathName = FileName
            FilePosition = 0
            ' FreeFile supplies an unused file number; every later FileGet and the final FileClose
            ' must use this same number.
            fileNumber = FreeFile()
            FileOpen(fileNumber, FileName, OpenMode.Binary)
            OpenVB6ArchiveFile = True
        Catch excep1 As ForecasterException
            Dim msg As String = excep1.Message
            If Not excep1.InnerException Is Nothing Then
                msg = excep1.InnerException.Message & vbNewLine & msg
            End If
            ShowMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch excep2 As ApplicationException
            ExceptionManager.Publish(excep2)
            ShowMsgBox(excep2.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch excep3 As Exception
            ExceptionManager.Publish(excep3)
            ShowMsgBox(excep3.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when all seven collections are read without an exception. New items are
    ''' added to the existing objectRoutines collections rather than replacing them. When a header
    ''' check fails, the reader that detects it has already called RemoveAllObjects, so partly built
    ''' collections do not survive.
    ''' </summary>
    Friend Function BuildObjectsFromVB6ArchiveFile(ByVal FileName As String) As Boolean
        BuildObjectsFromVB6ArchiveFile = False
        Dim fileNumber As Int32
        If Not OpenVB6ArchiveFile(FileName, fileNumber) Then Exit Function
        Try
            Dim nextIndex As Int32, numberOf As Int32
            ' The file opens with an array header. Reading it moves the file past it and confirms
            ' the array flag before the first count is expected.
            ReadArrayUpperBound(fileNumber, nextIndex)
            ReadCollectionCount(fileNumber, numberOf)
            Dim i As Int32
            Dim a As PlanItem
            ' A count of zero skips the loop, and the next read is the following collection's
            ' count. The collection order here must match the order the archive was written in, or
            ' the next header check fails.
            For i = 1 To numberOf
                ' Each item is preceded by its own array header. This must be consumed before
                ' ReadVB6Properties starts, because that method expects to begin at the item's
                ' first property.
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.ParametersCollection.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i
            ReadCollectionCount(fileNumber, numberOf)
            For i = 1 To numberOf
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.Persons.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i
            ReadCollectionCount(fileNumber, numberOf)
            For i = 1 To numberOf
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.Annuities.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i

            ReadCollectionCount(fileNumber, numberOf)
            For i = 1 To numberOf
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.Accounts.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i
            ReadCollectionCount(fileNumber, numberOf)
            For i = 1 To numberOf
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.Insurances.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i
            ReadCollectionCount(fileNumber, numberOf)
            For i = 1 To numberOf
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.IRAs.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i
            ReadCollectionCount(fileNumber, numberOf)
            For i = 1 To numberOf
                ReadArrayUpperBound(fileNumber, nextIndex)
                a = objectRoutines.Pensions.AddNewItem()
                a.ReadVB6Properties(fileNumber)
            Next i
            ' This point is reached only after the seventh collection has been read; any throw
            ' skips it and the function returns False.
            BuildObjectsFromVB6ArchiveFile = True
        Catch excep1 As ForecasterException
            Dim msg As String = "Error Reading VB6 Archive File" & vbNewLine & excep1.Message
            If Not excep1.InnerException Is Nothing Then
                ' The inner message goes first so the root cause appears above the file and offset
                ' text.
                msg = excep1.InnerException.Message & vbNewLine & msg
            End If
            ShowMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch excep2 As ApplicationException
            ExceptionManager.Publish(excep2)
            ShowMsgBox(excep2.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch excep3 As Exception
            ExceptionManager.Publish(excep3)
            ShowMsgBox(excep3.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            ' This runs on both success and failure, so the file number from OpenVB6ArchiveFile is
            ' always released once the open has succeeded.
            FileClose(fileNumber)
        End Try
    End Function
    ''' <summary>
    ''' Reads an account's five instruction sets in a fixed order: beneficiaries, payins, payouts,
    ''' transfers, then deposits. The file must be positioned at the beneficiaries count when this
    ''' is called. Each set gets a fresh PlanItem, created with a type name and True and with Parent
    ''' pointing back to the account. Any set the account already held is replaced, not merged.
    ''' </summary>
    Friend Sub ReadAccountInstructions(ByVal fileNumber As Int32, ByRef ParentAccount As PlanItem)
        Dim nextIndex As Int32, numberOf As Int32
        ' read beneficiary instruction set
        ParentAccount.Beneficiaries = New PlanItem("beneficiary", True)
        ParentAccount.Beneficiaries.Parent = ParentAccount
        ' Each set has the same layout as a top-level collection: a typed count, then for each
        ' item an array header followed by that item's properties.
        ReadCollectionCount(fileNumber, numberOf)
        Dim i As Int32
        Dim a As PlanItem
        For i = 1 To numberOf
            ReadArrayUpperBound(fileNumber, nextIndex)
            a = ParentAccount.Beneficiaries.AddNewItem()
            a.ReadVB6Properties(fileNumber)
        Next i
        ' read payin instruction set
        ParentAccount.Payins = New PlanItem("cost", True)
        ParentAccount.Payins.Parent = ParentAccount
        ReadCollectionCount(fileNumber, numberOf)
        For i = 1 To numberOf
            ReadArrayUpperBound(fileNumber, nextIndex)
            a = ParentAccount.Payins.AddNewItem()
            a.ReadVB6Properties(fileNumber)
        Next i
        ' read payout instruction set
        ParentAccount.Payouts = New PlanItem("withdrawal", True)
        ParentAccount.Payouts.Parent = ParentAccount
        ReadCollectionCount(fileNumber, numberOf)
        For i = 1 To numberOf
            ReadArrayUpperBound(fileNumber, nextIndex)
            a = ParentAccount.Payouts.AddNewItem()
            a.ReadVB6Properties(fileNumber)
        Next i
        ' read transfer instruction set
        ParentAccount.Transfers = New PlanItem("transfer", True)
        ParentAccount.Transfers.Parent = ParentAccount
        ReadCollectionCount(fileNumber, numberOf)
        For i = 1 To numberOf
            ReadArrayUpperBound(fileNumber, nextIndex)
            a = ParentAccount.Transfers.AddNewItem()
            a.ReadVB6Properties(fileNumber)
        Next i
        ' read deposit instruction set
        ParentAccount.Deposits = New PlanItem("deposit", True)
        ParentAccount.Deposits.Parent = ParentAccount
        ReadCollectionCount(fileNumber, numberOf)
        For i = 1 To numberOf
            ReadArrayUpperBound(fileNumber, nextIndex)
            a = ParentAccount.Deposits.AddNewItem()
            a.ReadVB6Properties(fileNumber)
        Next i
    End Sub
    ''' <summary>
    ''' Reads an 8-byte array header: a 4-byte flag, which must be 8192 or more, then a 4-byte upper
    ''' bound returned through ArrayUpperBound. On failure, FilePosition has already moved past the
    ''' flag, so the reported offset is 4 bytes beyond the flag's start.
    ''' </summary>
    Private Sub ReadArrayUpperBound(ByVal filenumber As Int32, ByRef ArrayUpperBound As Int32)
        Dim iProp As Int32
        FileGet(filenumber, iProp)
        FilePosition = FilePosition + 4
        ' Clearing all objects before throwing means a failed load leaves no mixture of old and
        ' new objects.
        If iProp < VB6VariantType.vbArray Then objectRoutines.RemoveAllObjects() : Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error1 in BuildObjectsFromVB6ArchiveFile. Not at an Array flag at file position=x" & Hex(FilePosition))
        FileGet(filenumber, ArrayUpperBound)
        FilePosition = FilePosition + 4
    End Sub
    ''' <summary>
    ''' Reads a 10-byte typed count: a 4-byte word below 8192, a 2-byte type that must be vbLong
    ''' (3), and a 4-byte count. Both checks fall through to the same clear-and-throw, so a wrong
    ''' flag and a wrong type produce the same error text, differing only in the reported offset.
    ''' </summary>
    Private Sub ReadCollectionCount(ByVal filenumber As Int32, ByRef CollectionCount As Int32)
        Dim iProp As Int32
        FileGet(filenumber, iProp)
        FilePosition = FilePosition + 4
        If iProp < VB6VariantType.vbArray Then
            Dim tProp As Short
            FileGet(filenumber, tProp)
            FilePosition = FilePosition + 2
            If tProp = VB6VariantType.vbLong Then
                FileGet(filenumber, CollectionCount)
                FilePosition = FilePosition + 4
                Exit Sub
            End If
        End If
        objectRoutines.RemoveAllObjects()
        Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error2 in BuildObjectsFromVB6ArchiveFile. Not at a collection count at file position=x" & Hex(FilePosition))
    End Sub
    ''' <summary>
    ''' Reads a property header of type vbCurrency, then an 8-byte integer scaled by 10000. For
    ''' example, a stored 25000 gives 2.5. The value is both assigned to outProperty and returned,
    ''' so callers may use either.
    ''' </summary>
    Friend Function GetProperty(ByVal fileNumber As Int32, ByRef outProperty As Decimal) As Decimal
        TestFilePosition(fileNumber, VB6VariantType.vbCurrency)
        Dim iProp As Long
        FileGet(fileNumber, iProp)
        FilePosition = FilePosition + 8
        ' Long divided by an integer yields Double in VB. With Option Strict Off, it is converted
        ' to Decimal implicitly on assignment.
        outProperty = iProp / 10000
        Return outProperty
    End Function
    ''' <summary>
    ''' Reads a vbSingle header, then 4 bytes straight into outProperty.
    ''' </summary>
    Friend Function GetProperty(ByVal fileNumber As Int32, ByRef outProperty As Single) As Single
        TestFilePosition(fileNumber, VB6VariantType.vbSingle)
        FileGet(fileNumber, outProperty)
        FilePosition = FilePosition + 4
        Return outProperty
    End Function
    ''' <summary>
    ''' Layout is a 2-byte byte count followed by that many ANSI (code page 1252) bytes. A count of zero
    ''' or less gives an empty string, and no bytes beyond the count are read. Because the count is
    ''' a Short, a string holds at most 32767 bytes.
    ''' </summary>
    Friend Function GetProperty(ByVal fileNumber As Int32, ByRef outProperty As String) As String
        Dim dic As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        TestFilePosition(fileNumber, VB6VariantType.vbString)
        Dim sProp As Short
        FileGet(fileNumber, sProp)
        FilePosition = FilePosition + 2
        Dim aryBytes As Byte()
        If sProp > 0 Then
            ' ReDim with an upper bound of sProp - 1 gives exactly sProp elements. FileGet fills
            ' the whole array, so a count of 5 reads 5 bytes and FilePosition grows by 5.
            ReDim aryBytes(sProp - 1)
            FileGet(fileNumber, aryBytes)
            FilePosition = FilePosition + sProp
            outProperty = dic.GetString(aryBytes)
        Else
            outProperty = ""
        End If
        Return outProperty
    End Function
    ''' <summary>
    ''' Reads a vbBoolean header, then a 2-byte word. Any nonzero value, including VB6's usual True
    ''' of -1, becomes True.
    ''' </summary>
    Friend Function GetProperty(ByVal fileNumber As Int32, ByRef outProperty As Boolean) As Boolean
        TestFilePosition(fileNumber, VB6VariantType.vbBoolean)
        Dim sProp As Short
        FileGet(fileNumber, sProp)
        FilePosition = FilePosition + 2
        outProperty = (sProp <> 0)
        Return outProperty
    End Function
    ''' <summary>
    ''' Reads a vbInteger header, then a 2-byte signed value.
    ''' </summary>
    Friend Function GetProperty(ByVal fileNumber As Int32, ByRef outProperty As Short) As Short
        TestFilePosition(fileNumber, VB6VariantType.vbInteger)
        FileGet(fileNumber, outProperty)
        FilePosition = FilePosition + 2
        Return outProperty
    End Function
    ''' <summary>
    ''' Reads a vbDate header, then an 8-byte date value; FilePosition advances by the 8 bytes
    ''' FileGet consumes.
    ''' </summary>
    Friend Function GetProperty(ByVal fileNumber As Int32, ByRef outProperty As Date) As Date
        TestFilePosition(fileNumber, VB6VariantType.vbDate)
        FileGet(fileNumber, outProperty)
        FilePosition = FilePosition + 8
        Return outProperty
    End Function
    ''' <summary>
    ''' Checks a property header of 6 bytes: a 4-byte word, then a 2-byte word. The 4-byte word
    ''' must be below the array flag, and the 2-byte word, the type, is compared with the expected
    ''' type, as ReadCollectionCount and ReadProperty read it. On a mismatch, all objects are cleared
    ''' and an exception is thrown.
    ''' </summary>
    Private Function TestFilePosition(ByVal fileNumber As Int32, ByVal ExpectedItemType As VB6VariantType) As Boolean
        ' Always returns True when it returns, so callers can ignore the result; any mismatch
        ' leaves by throwing.
        Dim iProp As Int32
        FileGet(fileNumber, iProp)
        Dim tProp As Short
        If iProp >= VB6VariantType.vbArray Then
            objectRoutines.RemoveAllObjects()
            ' FilePosition has not yet been advanced here, so this message reports the offset of
            ' the start of the header.
            Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error3 in BuildObjectsFromVB6ArchiveFile. Not at a property at file position=x" & Hex(FilePosition))
        End If
        FilePosition = FilePosition + 4
        FileGet(fileNumber, tProp)
        If tProp <> ExpectedItemType Then
            objectRoutines.RemoveAllObjects()
            ' This message reports the offset of the 2-byte type word, because only the 4-byte
            ' flag has been counted so far.
            Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error4 in BuildObjectsFromVB6ArchiveFile. Not at a property at file position=x" & Hex(FilePosition))
        End If
        FilePosition = FilePosition + 2
        Return True
    End Function

    '---------------------DEBUG---------------------------
    
    Friend Enum FileReadOperation As Int32
        ''' <summary>
        ''' Selects what ReadItem reads. Only readArrayFlag, readCollectionCount and readProperties
        ''' are used by ReadInstructions; the per-kind values read properties the same way, adding
        ''' only a different debug heading.
        ''' </summary>
        readArrayFlag = 1
        readCollectionCount = 2
        readParameter = 3
        readPerson = 4
        readAnnuity = 5
        readAsset = 6
        readInsurance = 7
        readIRA = 8
        readPension = 9
        readProperties = 10
    End Enum
    ''' <summary>
    ''' Follows the same five-set layout as ReadAccountInstructions but prints the values instead of
    ''' building objects. The array header's value is an upper bound, so pgroup + 1 properties are
    ''' read. For example, an upper bound of 11 means 12 properties.
    ''' </summary>
    Private Sub ReadInstructions(ByVal fileNumber As Int32)
        Dim propCount As Int32, i As Int32
        Dim j As Int32
        For j = 1 To 5
            Dim n As Int32 = ReadItem(fileNumber, FileReadOperation.readCollectionCount)
            For i = 1 To n
                Debug.Print("Instruction=" & CStr(j))
                Dim pgroup As Int32 = ReadItem(fileNumber, FileReadOperation.readArrayFlag)
                propCount = ReadItem(fileNumber, FileReadOperation.readProperties, pgroup + 1)
            Next i
        Next j
    End Sub
    ''' <summary>
    ''' Returns the array size or count for the first two operations. For the property operations it
    ''' returns 0, because the function result is never assigned on those paths. On a bad header it
    ''' shows a message, and End terminates the whole process instead of throwing.
    ''' </summary>
    Private Function ReadItem(ByVal fileNumber As Int32, ByVal Operation As FileReadOperation, Optional ByVal PropertyCount As Int32 = 0) As Int32
        Dim i As Int32
        Dim ArraySize As Int32 = 0
        Dim iProp As Int32
        Dim tProp As Short
        Dim dic As New System.Text.UTF7Encoding
        Select Case Operation
            Case FileReadOperation.readArrayFlag
                FileGet(fileNumber, iProp)
                FilePosition = FilePosition + 4
                ' This test is the reverse of ReadCollectionCount's: here a flag of 8192 or more
                ' is required.
                If iProp >= VB6VariantType.vbArray Then
                    FileGet(fileNumber, ArraySize)
                    FilePosition = FilePosition + 4
                    ReadItem = ArraySize
                Else
                    MyMsgBox("Error-not positioned at an Array flag", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                    End
                End If
            Case FileReadOperation.readCollectionCount
                FileGet(fileNumber, iProp)
                FilePosition = FilePosition + 4
                If iProp < VB6VariantType.vbArray Then
                    FileGet(fileNumber, tProp)
                    FilePosition = FilePosition + 2
                    If tProp = VB6VariantType.vbLong Then
                        FileGet(fileNumber, ArraySize)
                        FilePosition = FilePosition + 4
                        ReadItem = ArraySize
                    Else
                        MyMsgBox("Error-not positioned at a collection count", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                        End
                    End If
                Else
                    MyMsgBox("Error-not positioned at a collection count", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                    End
                End If
            Case FileReadOperation.readParameter
                Debug.Print("==Parameter==")
                ' PropertyCount is the number of properties to read, not an upper bound;
                ' ReadInstructions passes the bound plus one.
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readPerson
                Debug.Print("==Person==")
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readAnnuity
                Debug.Print("==Annuity==")
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readAsset
                Debug.Print("==Asset==")
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readInsurance
                Debug.Print("==Insurance==")
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readIRA
                Debug.Print("==IRA==")
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readPension
                Debug.Print("==Pension==")
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
            Case FileReadOperation.readProperties
                For i = 1 To PropertyCount
                    ReadProperty(fileNumber)
                Next i
        End Select
    End Function
    ''' <summary>
    ''' Reads one property header and its value, then prints the value. The value's byte size
    ''' depends on the type code: 2 for vbInteger and vbBoolean, 4 for vbLong and vbSingle, 8 for
    ''' vbDouble, vbCurrency and vbDate, and 2 plus the count for vbString. An unknown type code or
    ''' an array flag ends the process, because the size of what follows cannot be known.
    ''' </summary>
    Private Sub ReadProperty(ByVal fileNumber As Int32)
        Dim iProp As Int32
        Dim dic As New System.Text.UTF7Encoding
        FileGet(fileNumber, iProp)
        FilePosition = FilePosition + 4
        If iProp >= VB6VariantType.vbArray Then
            MyMsgBox("Error-not positioned at a property", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End
            Exit Sub
        End If
        Dim tProp As Short
        FileGet(fileNumber, tProp)
        FilePosition = FilePosition + 2
        Select Case tProp
            Case VB6VariantType.vbInteger
                Dim sProp As Short
                FileGet(fileNumber, sProp)
                FilePosition = FilePosition + 2
                Debug.Print(CStr(sProp))
            Case VB6VariantType.vbLong
                Dim lProp As Int32
                FileGet(fileNumber, lProp)
                FilePosition = FilePosition + 4
                Debug.Print(CStr(lProp))
            Case VB6VariantType.vbSingle
                Dim fProp As Single
                FileGet(fileNumber, fProp)
                FilePosition = FilePosition + 4
                Debug.Print(CStr(fProp))
            Case VB6VariantType.vbDouble
                Dim dProp As Double
                FileGet(fileNumber, dProp)
                FilePosition = FilePosition + 8
                Debug.Print(CStr(dProp))
            Case VB6VariantType.vbCurrency
                Dim iProp2 As Long
                FileGet(fileNumber, iProp2)
                FilePosition = FilePosition + 8
                ' Same scaling as the Decimal GetProperty: the stored integer is divided by 10000.
                Dim cProp As Decimal = iProp2 / 10000
                Debug.Print(CStr(cProp))
            Case VB6VariantType.vbDate
                Dim dtProp As Date
                FileGet(fileNumber, dtProp)
                FilePosition = FilePosition + 8
                Debug.Print(CStr(dtProp))
            Case VB6VariantType.vbString
                Dim ArrayLength As Short
                FileGet(fileNumber, ArrayLength)
                FilePosition = FilePosition + 2
                Dim aryBytes() As Byte
                ' A zero or negative length reads no bytes and prints a placeholder. This matches
                ' how the String GetProperty returns an empty string.
                If ArrayLength > 0 Then
                    ReDim aryBytes(ArrayLength - 1)
                    FileGet(fileNumber, aryBytes)
                    FilePosition = FilePosition + ArrayLength
                    Debug.Print(dic.GetString(aryBytes))
                Else
                    Debug.Print("---")
                End If
            Case VB6VariantType.vbBoolean
                Dim bProp As Short
                FileGet(fileNumber, bProp)
                FilePosition = FilePosition + 2
                Debug.Print(CStr(bProp))
            Case Else
                MyMsgBox("Unhandled case, VB6VariantType = " & CStr(tProp), MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End
        End Select
    End Sub
End Module
