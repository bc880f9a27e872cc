' Works out which file-system rights a Windows identity effectively holds on one path by reading
' that path's access rules once, when the object is built. The constructor walks every explicit
' and inherited rule. It first takes the rules naming the identity's own SID, then those naming
' each of its groups, and raises a deny flag and an allow flag for each right. The read-only right
' properties combine each pair so that deny wins. The Extended variants also consult the deny
' flags of component rights, and ToString lists the rights that come out True. Nothing changes
' after construction, so a changed ACL needs a new instance, and Valid tells whether the scan
' finished.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

Namespace Utilities

	''' <summary>
	''' One instance is a fixed snapshot for one path and one identity; all fields are written only
	''' in the constructor.
	''' </summary>
	Public Class clsAccessControlList

		''' <summary>
		''' The path is stored exactly as passed in and is not normalised or checked before a
		''' FileInfo is built from it.
		''' </summary>
		Private _path As String
		''' <summary>
		''' Its user SID and its group SIDs are matched against each rule; the one-argument
		''' constructor fills it with the identity the process runs under.
		''' </summary>
		Private _principal As WindowsIdentity
		''' <summary>
		''' Set to True only after both rule loops finish; any exception in the constructor leaves
		''' it False.
		''' </summary>
		Private _valid As Boolean = False

		''' <summary>
		''' Deny flags, one per right: each turns True when any matching deny rule carries every bit
		''' of that right, and nothing ever resets one to False.
		''' </summary>
		Private _denyAppendData As Boolean = False
		Private _denyChangePermissions As Boolean = False
		Private _denyCreateDirectories As Boolean = False
		Private _denyCreateFiles As Boolean = False
		Private _denyDelete As Boolean = False
		Private _denyDeleteSubdirectoriesAndFiles As Boolean = False
		Private _denyExecuteFile As Boolean = False
		Private _denyFullControl As Boolean = False
		Private _denyListDirectory As Boolean = False
		Private _denyModify As Boolean = False
		Private _denyRead As Boolean = False
		Private _denyReadAndExecute As Boolean = False
		Private _denyReadAttributes As Boolean = False
		Private _denyReadData As Boolean = False
		Private _denyReadExtendedAttributes As Boolean = False
		Private _denyReadPermissions As Boolean = False
		Private _denySynchronize As Boolean = False
		Private _denyTakeOwnership As Boolean = False
		Private _denyTraverse As Boolean = False
		Private _denyWrite As Boolean = False
		Private _denyWriteAttributes As Boolean = False
		Private _denyWriteData As Boolean = False
		Private _denyWriteExtendedAttributes As Boolean = False

		''' <summary>
		''' Allow flags are filled the same way from allow rules; a right is reported only when its
		''' allow flag is True and its deny flag is False.
		''' </summary>
		Private _allowAppendData As Boolean = False
		Private _allowChangePermissions As Boolean = False
		Private _allowCreateDirectories As Boolean = False
		Private _allowCreateFiles As Boolean = False
		Private _allowDelete As Boolean = False
		Private _allowDeleteSubdirectoriesAndFiles As Boolean = False
		Private _allowExecuteFile As Boolean = False
		Private _allowFullControl As Boolean = False
		Private _allowListDirectory As Boolean = False
		Private _allowModify As Boolean = False
		Private _allowRead As Boolean = False
		Private _allowReadAndExecute As Boolean = False
		Private _allowReadAttributes As Boolean = False
		Private _allowReadData As Boolean = False
		Private _allowReadExtendedAttributes As Boolean = False
		Private _allowReadPermissions As Boolean = False
		Private _allowSynchronize As Boolean = False
		Private _allowTakeOwnership As Boolean = False
		Private _allowTraverse As Boolean = False
		Private _allowWrite As Boolean = False
		Private _allowWriteAttributes As Boolean = False
		Private _allowWriteData As Boolean = False
		Private _allowWriteExtendedAttributes As Boolean = False

		''' <summary>
		''' Checks the rights of the identity the calling process runs under.
		''' </summary>
		Public Sub New(ByVal strPath As String)
			Me.New(strPath, _
						 WindowsIdentity.GetCurrent())
		End Sub

		''' <summary>
		''' Does all of the work: it reads the rules once and fills the flag fields, so the
		''' properties below only combine stored flags and never touch the file system.
		''' </summary>
		Public Sub New(ByVal strPath As String, ByVal oPrincipal As WindowsIdentity)
			_path = strPath
			_principal = oPrincipal

			' Everything up to setting _valid sits inside this Try, so a failure anywhere stops
			' the scan part way through.
			Try
				Dim colRules As AuthorizationRuleCollection
				' A relative path resolves against the process's current directory.
				Dim oFile As New FileInfo(_path)
				' Both explicit and inherited rules are requested, and identities come back as
				' SecurityIdentifier so they can be compared directly with the SIDs in User and
				' Groups; a rule returned under an account name would never match.
				colRules = oFile.GetAccessControl.GetAccessRules(True, True, GetType(SecurityIdentifier))

				'User permissions igang
				For Each rule As FileSystemAccessRule In colRules
					' Every rule for the user's own SID that applies to this path itself is applied
					' here. Flags are only ever set
					' to True, so the order of the rules does not matter. Deny is not resolved
					' against allow here; the getters do that.
					If _principal.User.Equals(rule.IdentityReference) AndAlso (rule.PropagationFlags And PropagationFlags.InheritOnly) <> PropagationFlags.InheritOnly Then
						' A rule is either deny or allow, so only one of the two branches runs for
						' it.
						If AccessControlType.Deny.Equals(rule.AccessControlType) Then
							'AppendData
							If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
								_denyAppendData = True
							End If
							'ChangePermissions
							If Me.hasAccessControlRight(FileSystemRights.ChangePermissions, rule) Then
								_denyChangePermissions = True
							End If
							'CreateDirectories
							If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
								' In the FileSystemRights enum, CreateDirectories has the same
								' value as AppendData. Likewise CreateFiles equals WriteData,
								' ListDirectory equals ReadData and Traverse equals ExecuteFile,
								' so each of these pairs of flags always ends up equal.
								_denyCreateDirectories = True
							End If
							'CreateFiles
							If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
								_denyCreateFiles = True
							End If
							'Delete
							If Me.hasAccessControlRight(FileSystemRights.Delete, rule) Then
								_denyDelete = True
							End If
							'DeleteSubdirectoriesAndFiles
							If Me.hasAccessControlRight(FileSystemRights.DeleteSubdirectoriesAndFiles, rule) Then
								_denyDeleteSubdirectoriesAndFiles = True
							End If
							'ExecuteFile
							If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
								_denyExecuteFile = True
							End If
							'FullControl
							If Me.hasAccessControlRight(FileSystemRights.FullControl, rule) Then
								' This flag needs a rule that holds every FullControl bit; a deny
								' of only part of it, such as Delete, leaves the flag False.
								_denyFullControl = True
							End If
							'ListDirectory
							If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
								_denyListDirectory = True
							End If
							'Modify
							If Me.hasAccessControlRight(FileSystemRights.Modify, rule) Then
								' A composite right such as Modify needs all of its bits in a
								' single rule; two rules that together cover Modify do not set
								' this flag.
								_denyModify = True
							End If
							'Read
							If Me.hasAccessControlRight(FileSystemRights.Read, rule) Then
								_denyRead = True
							End If
							'ReadAndExecute
							If Me.hasAccessControlRight(FileSystemRights.ReadAndExecute, rule) Then
								_denyReadAndExecute = True
							End If
							'ReadAttributes
							If Me.hasAccessControlRight(FileSystemRights.ReadAttributes, rule) Then
								_denyReadAttributes = True
							End If
							'ReadData
							If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
								_denyReadData = True
							End If
							'ReadExtendedAttributes
							If Me.hasAccessControlRight(FileSystemRights.ReadExtendedAttributes, rule) Then
								_denyReadExtendedAttributes = True
							End If
							'ReadPermissions
							If Me.hasAccessControlRight(FileSystemRights.ReadPermissions, rule) Then
								_denyReadPermissions = True
							End If
							'Synchronize
							If Me.hasAccessControlRight(FileSystemRights.Synchronize, rule) Then
								_denySynchronize = True
							End If
							'TakeOwnership
							If Me.hasAccessControlRight(FileSystemRights.TakeOwnership, rule) Then
								_denyTakeOwnership = True
							End If
							'Traverse
							If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
								_denyTraverse = True
							End If
							'Write
							If Me.hasAccessControlRight(FileSystemRights.Write, rule) Then
								_denyWrite = True
							End If
							'WriteAttributes
							If Me.hasAccessControlRight(FileSystemRights.WriteAttributes, rule) Then
								_denyWriteAttributes = True
							End If
							'WriteData
							If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
								_denyWriteData = True
							End If
							'WriteExtendedAttributes
							If Me.hasAccessControlRight(FileSystemRights.WriteExtendedAttributes, rule) Then
								_denyWriteExtendedAttributes = True
							End If

						ElseIf AccessControlType.Allow.Equals(rule.AccessControlType) Then
							'AppendData
							If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
								' The allow branch uses the same right-to-bit mapping as the deny
								' branch, so each allow flag pairs with the deny flag of the same
								' name.
								_allowAppendData = True
							End If
							'ChangePermissions
							If Me.hasAccessControlRight(FileSystemRights.ChangePermissions, rule) Then
								_allowChangePermissions = True
							End If
							'CreateDirectories
							If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
								_allowCreateDirectories = True
							End If
							'CreateFiles
							If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
								_allowCreateFiles = True
							End If
							'Delete
							If Me.hasAccessControlRight(FileSystemRights.Delete, rule) Then
								_allowDelete = True
							End If
							'DeleteSubdirectoriesAndFiles
							If Me.hasAccessControlRight(FileSystemRights.DeleteSubdirectoriesAndFiles, rule) Then
								_allowDeleteSubdirectoriesAndFiles = True
							End If
							'ExecuteFile
							If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
								_allowExecuteFile = True
							End If
							'FullControl
							If Me.hasAccessControlRight(FileSystemRights.FullControl, rule) Then
								_allowFullControl = True
							End If
							'ListDirectory
							If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
								_allowListDirectory = True
							End If
							'Modify
							If Me.hasAccessControlRight(FileSystemRights.Modify, rule) Then
								_allowModify = True
							End If
							'Read
							If Me.hasAccessControlRight(FileSystemRights.Read, rule) Then
								_allowRead = True
							End If
							'ReadAndExecute
							If Me.hasAccessControlRight(FileSystemRights.ReadAndExecute, rule) Then
								_allowReadAndExecute = True
							End If
							'ReadAttributes
							If Me.hasAccessControlRight(FileSystemRights.ReadAttributes, rule) Then
								_allowReadAttributes = True
							End If
							'ReadData
							If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
								_allowReadData = True
							End If
							'ReadExtendedAttributes
							If Me.hasAccessControlRight(FileSystemRights.ReadExtendedAttributes, rule) Then
								_allowReadExtendedAttributes = True
							End If
							'ReadPermissions
							If Me.hasAccessControlRight(FileSystemRights.ReadPermissions, rule) Then
								_allowReadPermissions = True
							End If
							'Synchronize
							If Me.hasAccessControlRight(FileSystemRights.Synchronize, rule) Then
								_allowSynchronize = True
							End If
							'TakeOwnership
							If Me.hasAccessControlRight(FileSystemRights.TakeOwnership, rule) Then
								_allowTakeOwnership = True
							End If
							'Traverse
							If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
								_allowTraverse = True
							End If
							'Write
							If Me.hasAccessControlRight(FileSystemRights.Write, rule) Then
								_allowWrite = True
							End If
							'WriteAttributes
							If Me.hasAccessControlRight(FileSystemRights.WriteAttributes, rule) Then
								_allowWriteAttributes = True
							End If
							'WriteData
							If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
								_allowWriteData = True
							End If
							'WriteExtendedAttributes
							If Me.hasAccessControlRight(FileSystemRights.WriteExtendedAttributes, rule) Then
								_allowWriteExtendedAttributes = True
							End If
						End If
					End If
				Next

				'Group permissions igang
				Dim userGroups As IdentityReferenceCollection = _principal.Groups
				' Each group SID is compared with every rule. A rule that matches both the user
				' and a group, or several groups, only sets the same flags again, which changes
				' nothing.
				For Each oUserGroup As IdentityReference In userGroups
					For Each rule As FileSystemAccessRule In colRules
						' Same filter as the user loop: the SID must match, and rules marked
						' InheritOnly are skipped.
						If oUserGroup.Equals(rule.IdentityReference) AndAlso (rule.PropagationFlags And PropagationFlags.InheritOnly) <> PropagationFlags.InheritOnly Then
							If AccessControlType.Deny.Equals(rule.AccessControlType) Then
								'AppendData
								If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
									' Group rules raise the same flags as user rules, so the
									' properties cannot tell whether a right came from the user or
									' from a group.
									_denyAppendData = True
								End If
								'ChangePermissions
								If Me.hasAccessControlRight(FileSystemRights.ChangePermissions, rule) Then
									_denyChangePermissions = True
								End If
								'CreateDirectories
								If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
									_denyCreateDirectories = True
								End If
								'CreateFiles
								If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
									_denyCreateFiles = True
								End If
								'Delete
								If Me.hasAccessControlRight(FileSystemRights.Delete, rule) Then
									_denyDelete = True
								End If
								'DeleteSubdirectoriesAndFiles
								If Me.hasAccessControlRight(FileSystemRights.DeleteSubdirectoriesAndFiles, rule) Then
									_denyDeleteSubdirectoriesAndFiles = True
								End If
								'ExecuteFile
								If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
									_denyExecuteFile = True
								End If
								'FullControl
								If Me.hasAccessControlRight(FileSystemRights.FullControl, rule) Then
									_denyFullControl = True
								End If
								'ListDirectory
								If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
									_denyListDirectory = True
								End If
								'Modify
								If Me.hasAccessControlRight(FileSystemRights.Modify, rule) Then
									_denyModify = True
								End If
								'Read
								If Me.hasAccessControlRight(FileSystemRights.Read, rule) Then
									_denyRead = True
								End If
								'ReadAndExecute
								If Me.hasAccessControlRight(FileSystemRights.ReadAndExecute, rule) Then
									_denyReadAndExecute = True
								End If
								'ReadAttributes
								If Me.hasAccessControlRight(FileSystemRights.ReadAttributes, rule) Then
									_denyReadAttributes = True
								End If
								'ReadData
								If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
									_denyReadData = True
								End If
								'ReadExtendedAttributes
								If Me.hasAccessControlRight(FileSystemRights.ReadExtendedAttributes, rule) Then
									_denyReadExtendedAttributes = True
								End If
								'ReadPermissions
								If Me.hasAccessControlRight(FileSystemRights.ReadPermissions, rule) Then
									_denyReadPermissions = True
								End If
								'Synchronize
								If Me.hasAccessControlRight(FileSystemRights.Synchronize, rule) Then
									_denySynchronize = True
								End If
								'TakeOwnership
								If Me.hasAccessControlRight(FileSystemRights.TakeOwnership, rule) Then
									_denyTakeOwnership = True
								End If
								'Traverse
								If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
									_denyTraverse = True
								End If
								'Write
								If Me.hasAccessControlRight(FileSystemRights.Write, rule) Then
									_denyWrite = True
								End If
								'WriteAttributes
								If Me.hasAccessControlRight(FileSystemRights.WriteAttributes, rule) Then
									_denyWriteAttributes = True
								End If
								'WriteData
								If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
									_denyWriteData = True
								End If
								'WriteExtendedAttributes
								If Me.hasAccessControlRight(FileSystemRights.WriteExtendedAttributes, rule) Then
									_denyWriteExtendedAttributes = True
								End If

							ElseIf AccessControlType.Allow.Equals(rule.AccessControlType) Then
								'AppendData
								If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
									_allowAppendData = True
								End If
								'ChangePermissions
								If Me.hasAccessControlRight(FileSystemRights.ChangePermissions, rule) Then
									_allowChangePermissions = True
								End If
								'CreateDirectories
								If Me.hasAccessControlRight(FileSystemRights.AppendData, rule) Then
									_allowCreateDirectories = True
								End If
								'CreateFiles
								If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
									_allowCreateFiles = True
								End If
								'Delete
								If Me.hasAccessControlRight(FileSystemRights.Delete, rule) Then
									_allowDelete = True
								End If
								'DeleteSubdirectoriesAndFiles
								If Me.hasAccessControlRight(FileSystemRights.DeleteSubdirectoriesAndFiles, rule) Then
									_allowDeleteSubdirectoriesAndFiles = True
								End If
								'ExecuteFile
								If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
									_allowExecuteFile = True
								End If
								'FullControl
								If Me.hasAccessControlRight(FileSystemRights.FullControl, rule) Then
									_allowFullControl = True
								End If
								'ListDirectory
								If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
									_allowListDirectory = True
								End If
								'Modify
								If Me.hasAccessControlRight(FileSystemRights.Modify, rule) Then
									_allowModify = True
								End If
								'Read
								If Me.hasAccessControlRight(FileSystemRights.Read, rule) Then
									_allowRead = True
								End If
								'ReadAndExecute
								If Me.hasAccessControlRight(FileSystemRights.ReadAndExecute, rule) Then
									_allowReadAndExecute = True
								End If
								'ReadAttributes
								If Me.hasAccessControlRight(FileSystemRights.ReadAttributes, rule) Then
									_allowReadAttributes = True
								End If
								'ReadData
								If Me.hasAccessControlRight(FileSystemRights.ReadData, rule) Then
									_allowReadData = True
								End If
								'ReadExtendedAttributes
								If Me.hasAccessControlRight(FileSystemRights.ReadExtendedAttributes, rule) Then
									_allowReadExtendedAttributes = True
								End If
								'ReadPermissions
								If Me.hasAccessControlRight(FileSystemRights.ReadPermissions, rule) Then
									_allowReadPermissions = True
								End If
								'Synchronize
								If Me.hasAccessControlRight(FileSystemRights.Synchronize, rule) Then
									_allowSynchronize = True
								End If
								'TakeOwnership
								If Me.hasAccessControlRight(FileSystemRights.TakeOwnership, rule) Then
									_allowTakeOwnership = True
								End If
								'Traverse
								If Me.hasAccessControlRight(FileSystemRights.ExecuteFile, rule) Then
									_allowTraverse = True
								End If
								'Write
								If Me.hasAccessControlRight(FileSystemRights.Write, rule) Then
									_allowWrite = True
								End If
								'WriteAttributes
								If Me.hasAccessControlRight(FileSystemRights.WriteAttributes, rule) Then
									_allowWriteAttributes = True
								End If
								'WriteData
								If Me.hasAccessControlRight(FileSystemRights.WriteData, rule) Then
									_allowWriteData = True
								End If
								'WriteExtendedAttributes
								If Me.hasAccessControlRight(FileSystemRights.WriteExtendedAttributes, rule) Then
									_allowWriteExtendedAttributes = True
								End If
							End If
						End If
					Next
				Next
				' Reached only when reading the rules and both loops completed without an
				' exception.
				_valid = True
			Catch ex As Exception
				' Every exception is caught here, including one from reading the access control of
				' a path that is missing or unreadable. Flags set before the failure keep their
				' values, so callers should check Valid before relying on the rights.
				_valid = False
			End Try
		End Sub

		''' <summary>
		''' Returns the identity the rules were matched against, which is not necessarily the
		''' current one.
		''' </summary>
		Public ReadOnly Property WindowsIdentity() As WindowsIdentity
			Get
				Return _principal
			End Get
		End Property

		Public ReadOnly Property Path() As String
			Get
				Return _path
			End Get
		End Property

		''' <summary>
		''' False means the rule scan threw; the rights properties still answer from whatever flags
		''' had been set, and none of them checks this value.
		''' </summary>
		Public ReadOnly Property Valid() As Boolean
			Get
				Return _valid
			End Get
		End Property

		''' <summary>
		''' Every plain right property follows the same rule. It returns False if any deny rule
		''' covered all of the right's bits, and otherwise True only if some allow rule did. Deny
		''' wins whether it came from the user or a group, and whether it was explicit or inherited.
		''' </summary>
		Public ReadOnly Property AppendData() As Boolean
			Get
				If _denyAppendData = True Then Return False
				If _allowAppendData = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ChangePermissions() As Boolean
			Get
				If _denyChangePermissions = True Then Return False
				If _allowChangePermissions = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property CreateDirectories() As Boolean
			Get
				If _denyCreateDirectories = True Then Return False
				If _allowCreateDirectories = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property CreateFiles() As Boolean
			Get
				If _denyCreateFiles = True Then Return False
				If _allowCreateFiles = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property [Delete]() As Boolean
			Get
				If _denyDelete = True Then Return False
				If _allowDelete = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property DeleteSubdirectoriesAndFiles() As Boolean
			Get
				If _denyDeleteSubdirectoriesAndFiles = True Then Return False
				If _allowDeleteSubdirectoriesAndFiles = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ExecuteFile() As Boolean
			Get
				If _denyExecuteFile = True Then Return False
				If _allowExecuteFile = False Then Return False
				Return True
			End Get
		End Property

		''' <summary>
		''' True only when a single allow rule held every FullControl bit and no deny rule did.
		''' </summary>
		Public ReadOnly Property FullControl() As Boolean
			Get
				If _denyFullControl = True Then Return False
				If _allowFullControl = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ListDirectory() As Boolean
			Get
				If _denyListDirectory = True Then Return False
				If _allowListDirectory = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property Modify() As Boolean
			Get
				If _denyModify = True Then Return False
				If _allowModify = False Then Return False
				Return True
			End Get
		End Property

		'Se http://msdn.microsoft.com/en-en/library/system.security.accesscontrol.filesystemrights
		Public ReadOnly Property ModifyExtended() As Boolean
			Get
				' Adds deny checks on component rights. Example: a group is allowed Modify and the
				' user is denied only Write. The Write deny lacks the Delete and execute bits, so
				' _denyModify stays False and Modify returns True, but _denyWrite is True, so this
				' returns False.
				If _denyModify = True Then Return False
				If _allowModify = False Then Return False
				If _denyReadAndExecute = True Then Return False
				If _denyWrite = True Then Return False
				If _denyDelete = True Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property Read() As Boolean
			Get
				If _denyRead = True Then Return False
				If _allowRead = False Then Return False
				Return True
			End Get
		End Property

		'Se http://msdn.microsoft.com/en-en/library/system.security.accesscontrol.filesystemrights
		Public ReadOnly Property ReadExtended() As Boolean
			Get
				' Read combines ReadData, ReadExtendedAttributes, ReadAttributes and
				' ReadPermissions. Example: Read is allowed and only ReadData is denied. Read
				' stays True because the deny rule lacks the other three bits, while this returns
				' False.
				If _denyRead = True Then Return False
				If _allowRead = False Then Return False
				If _denyReadData = True Then Return False
				If _denyReadExtendedAttributes = True Then Return False
				If _denyReadAttributes = True Then Return False
				If _denyReadPermissions = True Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ReadAndExecute() As Boolean
			Get
				If _denyReadAndExecute = True Then Return False
				If _allowReadAndExecute = False Then Return False
				Return True
			End Get
		End Property

		'Se http://msdn.microsoft.com/en-en/library/system.security.accesscontrol.filesystemrights
		Public ReadOnly Property ReadAndExecuteExtended() As Boolean
			Get
				' Also returns False when a deny covers all of Read or ExecuteFile, even though no
				' deny covered the whole of ReadAndExecute.
				If _denyReadAndExecute = True Then Return False
				If _allowReadAndExecute = False Then Return False
				If _denyRead = True Then Return False
				If _denyExecuteFile = True Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ReadAttributes() As Boolean
			Get
				If _denyReadAttributes = True Then Return False
				If _allowReadAttributes = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ReadData() As Boolean
			Get
				If _denyReadData = True Then Return False
				If _allowReadData = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ReadExtendedAttributes() As Boolean
			Get
				If _denyReadExtendedAttributes = True Then Return False
				If _allowReadExtendedAttributes = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property ReadPermissions() As Boolean
			Get
				If _denyReadPermissions = True Then Return False
				If _allowReadPermissions = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property Synchronize() As Boolean
			Get
				If _denySynchronize = True Then Return False
				If _allowSynchronize = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property TakeOwnership() As Boolean
			Get
				If _denyTakeOwnership = True Then Return False
				If _allowTakeOwnership = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property Traverse() As Boolean
			Get
				If _denyTraverse = True Then Return False
				If _allowTraverse = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property Write() As Boolean
			Get
				If _denyWrite = True Then Return False
				If _allowWrite = False Then Return False
				Return True
			End Get
		End Property

		'Se http://msdn.microsoft.com/en-en/library/system.security.accesscontrol.filesystemrights
		Public ReadOnly Property WriteExtended() As Boolean
			Get
				' Write combines WriteData, AppendData, WriteExtendedAttributes and
				' WriteAttributes; a deny on any one of these makes this False while Write itself
				' may still be True.
				If _denyWrite = True Then Return False
				If _allowWrite = False Then Return False
				If _denyWriteData = True Then Return False
				If _denyAppendData = True Then Return False
				If _denyWriteExtendedAttributes = True Then Return False
				If _denyWriteAttributes = True Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property WriteAttributes() As Boolean
			Get
				If _denyWriteAttributes = True Then Return False
				If _allowWriteAttributes = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property WriteData() As Boolean
			Get
				If _denyWriteData = True Then Return False
				If _allowWriteData = False Then Return False
				Return True
			End Get
		End Property

		Public ReadOnly Property WriteExtendedAttributes() As Boolean
			Get
				If _denyWriteExtendedAttributes = True Then Return False
				If _allowWriteExtendedAttributes = False Then Return False
				Return True
			End Get
		End Property

		''' <summary>
		''' True only when the rule holds every bit of the requested right; extra bits in the rule
		''' do not matter. Example: a rule with Read passes for ReadData, but a rule with only
		''' ReadData fails for Read, because the AND leaves just the ReadData bit.
		''' </summary>
		Public Function hasAccessControlRight(ByVal oAccessRight As FileSystemRights, ByVal oRule As FileSystemAccessRule) As Boolean
			Return (oAccessRight And oRule.FileSystemRights) = oAccessRight
		End Function

		''' <summary>
		''' Builds a comma-separated list of the plain right properties that are True, always in
		''' this fixed order; the Extended properties are not included. Example: a single allow rule
		''' with exactly Read gives
		''' "ListDirectory,Read,ReadAttributes,ReadData,ReadExtendedAttributes,ReadPermissions".
		''' </summary>
		Public Overrides Function ToString() As String
			Dim strRights As String = ""
			If Me.AppendData Then
				' A comma is added only before the second and later names, so the result never
				' starts or ends with one.
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "AppendData"
			End If
			If Me.ChangePermissions Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ChangePermissions"
			End If
			If Me.CreateDirectories Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "CreateDirectories"
			End If
			If Me.CreateFiles Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "CreateFiles"
			End If
			If Me.Delete Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "Delete"
			End If
			If Me.DeleteSubdirectoriesAndFiles Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "DeleteSubdirectoriesAndFiles"
			End If
			If Me.ExecuteFile Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ExecuteFile"
			End If
			If Me.FullControl Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "FullControl"
			End If
			If Me.ListDirectory Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ListDirectory"
			End If
			If Me.Modify Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "Modify"
			End If
			If Me.Read Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "Read"
			End If
			If Me.ReadAndExecute Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ReadAndExecute"
			End If
			If Me.ReadAttributes Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ReadAttributes"
			End If
			If Me.ReadData Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ReadData"
			End If
			If Me.ReadExtendedAttributes Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ReadExtendedAttributes"
			End If
			If Me.ReadPermissions Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "ReadPermissions"
			End If
			If Me.Synchronize Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "Synchronize"
			End If
			If Me.TakeOwnership Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "TakeOwnership"
			End If
			If Me.Traverse Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "Traverse"
			End If
			If Me.Write Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "Write"
			End If
			If Me.WriteAttributes Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "WriteAttributes"
			End If
			If Me.WriteData Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "WriteData"
			End If
			If Me.WriteExtendedAttributes Then
				If Not String.IsNullOrEmpty(strRights) Then strRights = strRights & ","
				strRights = strRights & "WriteExtendedAttributes"
			End If

			' This is also the result when reading the rules failed before any flag was set.
			If String.IsNullOrEmpty(strRights) Then strRights = "None"

			Return strRights
		End Function

	End Class

End Namespace
