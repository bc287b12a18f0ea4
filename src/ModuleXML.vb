Option Strict On
Option Explicit On 
Option Compare Binary

Imports System

'========================================================================================================
' PARSE, VALIDATE, AND SET UP FORECASTER OBJECTS FROM INPUT FILES
'========================================================================================================
Module ModuleXML
	Public Function BuildXMLDocFromFileData(ByRef TheFileData As String) As System.Xml.XmlDocument

		Dim XMLDoc As New System.Xml.XmlDocument

		' The resolver must be cleared before LoadXml for this to apply to the load.
		XMLDoc.XmlResolver = Nothing												'... never resolve external entities or DTDs

		Try
			XMLDoc.LoadXml(TheFileData)
			Return XMLDoc
		Catch ex As Exception
			Throw New ForecasterException("Error in building XML document from the input file." & vbCrLf & "Possibly badly formed Forecaster data in the input file.", ex)
		End Try

	End Function
	Public Sub BuildObjectsFromXMLDoc(ByRef XMLDoc As System.Xml.XmlDocument)

		Dim ThisNode As System.Xml.XmlNode
		Try
			' A document with no nodes at all is raised as an error and wrapped below.
			If Not XMLDoc.HasChildNodes Then Throw New ForecasterException
			' An empty root element adds no objects and is not an error.
			If XMLDoc.DocumentElement.FirstChild Is Nothing Then Exit Sub

			ThisNode = XMLDoc.DocumentElement.FirstChild				'... jump inside "<forecaster>" and look at children
			ParseXMLNodes(ThisNode)
		Catch ex As Exception
			Throw New ForecasterException("Error in building objects from the input file data." & vbCrLf & "Possibly badly formed Forecaster data in the input file.", ex)
		End Try
	End Sub
	Private Sub ParseXMLNodes(ByRef ThisNode As System.Xml.XmlNode, Optional ByRef AccountObject As PlanItem = Nothing, Optional ByRef InstructionObject As PlanItem = Nothing)

		Dim IsAccount As Boolean = False, IsInstruction As Boolean = False
		Dim ChildNode As System.Xml.XmlNode, ObjectText As String

		Do

			If ThisNode.HasChildNodes Then												'... if the current XML tag has CHILDREN...
				ChildNode = ThisNode.FirstChild

				' Only the first child is checked, so an element whose first child is text counts
				' as a data leaf, and any later children it has are ignored.
				If ChildNode.NodeType = Xml.XmlNodeType.Text Then						'... and this tag has TEXT...
					' An open instruction takes precedence, so leaves inside an instruction go to
					' it and not to the account that encloses it.
					If Not InstructionObject Is Nothing Then								'... and if we have an XML INSTRUCTION in progress...
						InstructionObject.SetDataItem(ThisNode.Name, ChildNode.Value)		'... add a DATA item to the PlanItem corresponding to the INSTRUCTION XML tag
					ElseIf Not AccountObject Is Nothing Then								'... or if we have an XML ACCOUNT in progress...
						AccountObject.SetDataItem(ThisNode.Name, ChildNode.Value)			'... add a FIELD to the PlanItem corresponding to the ACCOUNT XML tag

					End If
				Else																		'... if the current tag has CHILD TAGS...
					ObjectText = ThisNode.Name												'... make note of the XML tag name
					Select Case ObjectText													'... what is this TAG?
					Case "annuity"															'... this is an ANNUITY
						AccountObject = objectRoutines.Annuities.AddNewItem()
						IsAccount = True
					' Each pair of names loads into the same collection, so files written with
					' either tag name still load.
					Case "account", "asset"													'... this is an ACCOUNT
						AccountObject = objectRoutines.Accounts.AddNewItem()
						IsAccount = True
					Case "insurance"														'... this is an INSURANCE POLICY
						AccountObject = objectRoutines.Insurances.AddNewItem()
						IsAccount = True
					Case "ira"																'... this is an IRA
						AccountObject = objectRoutines.IRAs.AddNewItem()
						IsAccount = True
					Case "params"															'... this is a set of PARAMETERS
						AccountObject = objectRoutines.ParametersCollection.AddNewItem()
						IsAccount = True
					Case "pension"															'... this is a PENSION
						AccountObject = objectRoutines.Pensions.AddNewItem()
						IsAccount = True
					Case "person"															'... this is a PERSON
						AccountObject = objectRoutines.Persons.AddNewItem()
						IsAccount = True
					Case "assignedsourcerank"												'... is this a SOURCE RANK INSTRUCTION?
						' Instruction tags need an enclosing account. Outside one, AccountObject
						' is Nothing, and the error is rethrown as the badly-formed-data
						' ForecasterException.
						InstructionObject = AccountObject.SourceRanks.AddNewItem()
						IsInstruction = True
					Case "parameterchange"													'... is this a PARAMETER CHANGE INSTRUCTION?
						InstructionObject = AccountObject.ParmChanges.AddNewItem()
						IsInstruction = True
					Case "beneficiary"														'... is this a BENEFICIARY INSTRUCTION?
						InstructionObject = AccountObject.Beneficiaries.AddNewItem()
						IsInstruction = True
					Case "deposit"															'... is this a DEPOSIT INSTRUCTION?
						InstructionObject = AccountObject.Deposits.AddNewItem()
						IsInstruction = True
						' Option Compare Binary makes this match case-sensitive: only an
						' ObjectType of exactly "ira" sets the IRA flag, on both the collection
						' and the new item.
						If AccountObject.ObjectType = "ira" Then
							AccountObject.Deposits.DepositToIRA = True
							InstructionObject.DepositToIRA = True
						End If
					Case "cost", "payin"													'... is this a PAYIN INSTRUCTION?
						InstructionObject = AccountObject.Payins.AddNewItem()
						IsInstruction = True
					Case "withdrawal", "payout"												'... is this a PAYOUT INSTRUCTION?
						InstructionObject = AccountObject.Payouts.AddNewItem()
						IsInstruction = True
						If AccountObject.ObjectType = "ira" Then
							AccountObject.Payouts.DistributionFromIRA = True
							InstructionObject.DistributionFromIRA = True
						End If
					Case "transfer"															'... is this a TRANSFER INSTRUCTION?
						InstructionObject = AccountObject.Transfers.AddNewItem()
						IsInstruction = True
						If AccountObject.ObjectType = "ira" Then
							AccountObject.Transfers.DistributionFromIRA = True
							InstructionObject.DistributionFromIRA = True
						End If
					' Unknown tags, such as collection wrappers, create nothing. Their children
					' are still parsed with the current account and instruction passed through.
					Case Else
					End Select

					' -------- recursive call to handle children (if any's present) -----------------------
					ParseXMLNodes(ChildNode, AccountObject, InstructionObject)

					' AccountObject and InstructionObject are ByRef and shared with the caller.
					' Only the object made at this level is cleared, so it does not carry over
					' into the next sibling tag.
					If IsAccount Then AccountObject = Nothing
					IsAccount = False
					If IsInstruction Then InstructionObject = Nothing
					IsInstruction = False
				End If
			End If

			ThisNode = ThisNode.NextSibling												'... move to the NEXT node
		Loop While Not ThisNode Is Nothing

	End Sub
	Public Function BuildXMLDocFromForecasterObjects() As System.Xml.XmlDocument

		Try
			Dim XMLDoc As System.Xml.XmlDocument = Nothing
			Dim XMLProc As System.Xml.XmlProcessingInstruction
			Dim XMLRootNode As System.Xml.XmlNode
			Dim CollectionObject As PlanItem

			' -------- create the XML document --------------------------------------------------------
			XMLDoc = New System.Xml.XmlDocument
			' -------- set up the root (document) node ------------------------------------------------
			XMLProc = XMLDoc.CreateProcessingInstruction("xml", "version=""1.0""")
			' The declaration goes in before the root element so that it heads the file.
			XMLDoc.AppendChild(XMLProc)
			' -------- set up the system commands and globals -----------------------------------------
			XMLDoc.PreserveWhitespace = False
			' -------- set up a node for the application globals --------------------------------------
			XMLRootNode = XMLDoc.CreateElement("forecaster")
			Dim ForecasterVersionAttr, DeploymentVersionAttr, UserIdAttr, ExampleFileAttr As System.Xml.XmlAttribute
			ForecasterVersionAttr = XMLDoc.CreateAttribute("applicationversion")
			DeploymentVersionAttr = XMLDoc.CreateAttribute("deploymentversion")
			UserIdAttr = XMLDoc.CreateAttribute("userid")
			ExampleFileAttr = XMLDoc.CreateAttribute("examplefile")

			ForecasterVersionAttr.Value = VersionCaption
			' Both version attributes carry the same caption.
			DeploymentVersionAttr.Value = VersionCaption
			UserIdAttr.Value = PlanList.SerialId
			ExampleFileAttr.Value = CStr(InDevEnv())

			XMLRootNode.Attributes.SetNamedItem(ForecasterVersionAttr)
			XMLRootNode.Attributes.SetNamedItem(DeploymentVersionAttr)
			XMLRootNode.Attributes.SetNamedItem(UserIdAttr)
			XMLRootNode.Attributes.SetNamedItem(ExampleFileAttr)
			XMLDoc.AppendChild(XMLRootNode)
			' -------- set up each collection node ----------------------------------------------------
			CollectionObject = objectRoutines.ParametersCollection
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)
			CollectionObject = objectRoutines.Persons
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)
			CollectionObject = objectRoutines.Accounts
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)
			CollectionObject = objectRoutines.IRAs
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)
			CollectionObject = objectRoutines.Pensions
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)
			CollectionObject = objectRoutines.Annuities
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)
			CollectionObject = objectRoutines.Insurances
			BuildXMLAccountCollectionNode(XMLDoc, XMLRootNode, CollectionObject)

			Return XMLDoc

		Catch ex As Exception
			Throw New ForecasterException("Error in BuildXMLDocFromForecasterObjects - possibly bad object structure?", ex)
		End Try

	End Function
	Private Sub BuildXMLAccountCollectionNode(ByRef XMLDoc As System.Xml.XmlDocument, ByRef XMLParentNode As System.Xml.XmlNode, ByRef CollectionOfAccounts As PlanItem)

		Dim AccountType As String
		Dim XMLAcctNode As System.Xml.XmlNode
		Dim XMLSubNode As System.Xml.XmlNode
		Dim CountAttr As System.Xml.XmlAttribute
		Dim Acct, PC As PlanItem

		If CollectionOfAccounts Is Nothing Then Exit Sub
		' An empty collection writes no element, so a reloaded plan simply has nothing for it.
		' Clearing the ByRef argument only clears the caller's local variable, not the collection.
		If CollectionOfAccounts.Count = 0 Then CollectionOfAccounts = Nothing : Exit Sub

		' Collection wrapper tags are lower-cased in the same way.
		AccountType = LCase(CollectionOfAccounts.GetXmlNodeText)
		XMLAcctNode = XMLDoc.CreateElement(AccountType)
		CountAttr = XMLDoc.CreateAttribute("count")
		CountAttr.Value = CStr(CollectionOfAccounts.Count)
		XMLAcctNode.Attributes.SetNamedItem(CountAttr)
		XMLParentNode.AppendChild(XMLAcctNode)

		Dim idx As Integer
		For Each Acct In CollectionOfAccounts.theCollection
			XMLSubNode = Acct.BuildXMLItemNode(XMLDoc, XMLAcctNode, idx)
			' Instruction collections are written in this order under each item's node.
			If Acct.HasInstructions Then
				PC = Acct.Beneficiaries
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
				PC = Acct.Payins
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
				PC = Acct.Payouts
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
				PC = Acct.Transfers
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
				PC = Acct.Deposits
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
				PC = Acct.ParmChanges
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
				PC = Acct.SourceRanks
				BuildXMLInstructionCollectionNode(XMLDoc, XMLSubNode, PC)
			End If
			Acct = Nothing
		Next

		CollectionOfAccounts = Nothing
	End Sub
	Private Sub BuildXMLInstructionCollectionNode(ByRef XMLDoc As System.Xml.XmlDocument, ByRef XMLParentNode As System.Xml.XmlNode, ByRef CollectionOfInstructions As PlanItem)

		Dim InstructionType As String
		Dim XMLInstrNode As System.Xml.XmlNode
		Dim CountAttr As System.Xml.XmlAttribute
		Dim idx, ctr As Integer
		Dim Instr As PlanItem

		If CollectionOfInstructions Is Nothing Then Exit Sub
		' As with accounts, an empty instruction collection leaves no element in the file.
		If CollectionOfInstructions.Count = 0 Then CollectionOfInstructions = Nothing : Exit Sub

		InstructionType = LCase(CollectionOfInstructions.GetXmlNodeText)
		XMLInstrNode = XMLDoc.CreateElement(InstructionType)
		CountAttr = XMLDoc.CreateAttribute("count")
		CountAttr.Value = CStr(CollectionOfInstructions.Count)
		XMLInstrNode.Attributes.SetNamedItem(CountAttr)
		XMLParentNode.AppendChild(XMLInstrNode)

		idx = CollectionOfInstructions.Count
		' Item is indexed from 1 to Count, and that position is what each item node receives.
		For ctr = 1 To idx
			Instr = CollectionOfInstructions.Item(ctr)
			Instr.BuildXMLItemNode(XMLDoc, XMLInstrNode, ctr)
			Instr = Nothing
		Next

		CollectionOfInstructions = Nothing
	End Sub

	Public Function BuildXMLLeafNode(ByRef XMLDoc As System.Xml.XmlDocument, ByRef XMLParentNode As System.Xml.XmlNode, ByVal ElementName As String, ByVal ElementValue As String, Optional ByRef ClonedObject As PlanItem = Nothing) As System.Xml.XmlNode
		' -------- builds a leaf node (plus its text sub-node) and builds it into the parent XML node tree -------------------------------------------
		If Not ClonedObject Is Nothing Then
			' In clone mode no XML is built and Nothing is returned. The data goes into the clone,
			' except ObjectIDStamp, which the clone does not take from the source.
			If ElementName <> "ObjectIDStamp" Then ClonedObject.SetDataItem(ElementName, ElementValue)
			Return Nothing
		Else
			Dim XMLNode As System.Xml.XmlNode
			' Tags are written lower-case because the loader's tag matches are case-sensitive
			' lower-case names.
			XMLNode = XMLDoc.CreateElement(LCase(ElementName))
			XMLNode.AppendChild(XMLDoc.CreateTextNode(ElementValue))		'... append the data VALUE as a TEXT NODE to the data NODE we just created
			XMLParentNode.AppendChild(XMLNode)								'... append the data NODE to the PARENT node we are passed
			Return XMLNode
		End If

	End Function

End Module
