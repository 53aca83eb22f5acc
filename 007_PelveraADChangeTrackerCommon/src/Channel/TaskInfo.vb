Namespace Channel

    ''' <summary>
    ''' Plain holder for one audit task's settings: scope, credentials, export, print and e-mail
    ''' options. No setter validates its value.
    ''' </summary>
    Public Class TaskInfo

#Region " Instance variables "

        'DomainTable's containing the data r.g below
        'DomainName [datatype: varchar]
        'DomainControllerName [datatype: varchar]
        'Scope [datatype: varchar]
        'IncludeSubContainers [datatype: varchar]
        Private mDomainTable As DataTable

        ''' <summary>
        ''' Every instance has this same name. TaskName is read-only, and nothing in the class
        ''' changes it.
        ''' </summary>
        Private mTaskName As String = "ADChangeTracker-Auditing"
        Private mDomainName As String
        Private mDomainControllerName As String

        ' Audit Scope info
        Private mAuditingScope() As String
        ''' <summary>
        ''' Setters accept arrays of any length. Nothing here keeps this array the same length as
        ''' mAuditingScope.
        ''' </summary>
        Private mIncludeSubContainers() As Boolean
        'Extract Membership info along with GPO Auditing info
        Private mIncludeGPOAuditing As Boolean


        '' Other settings
        '' Login details 
        Private mUserName As String ' username
        ''' <summary>
        ''' The password is held as given, with no transformation.
        ''' </summary>
        Private mPassword As String ' Password

        '' Collection Settings
        Private mEventLogCollection As Boolean
        ''' <summary>
        ''' Public field of structure type. Its members can be assigned in place, for example
        ''' task.PagesSetupInfo.IsLandScape = True, which a property returning a copy would not
        ''' allow.
        ''' </summary>
        Public PagesSetupInfo As PageSettingsInfo

        '' Time Stamp Folder
        Private mExportToTimeStampFolder As Boolean
        '' Exports
        Private mExportReport As Boolean


        'Export file name & location
        Private mExportPath As String

        'Export format
        Private mExportFormat As String


        '' Printing
        Private mPrinterName As String

        Private mPrintReport As Boolean

        ''' E-Mail settings
        '' E-mail

        ' Visible not-visible
        Private mEmailReport As Boolean

        ' recepients email
        Private mEMailToAddress As String

        ' subject text
        Private mEMailSubjectText As String

        ' body text
        Private mEMailBodyText As String

        ' Format
        Private mEMailAttachFormat As String

        ' compress
        Private mEMailCanCompress As Boolean

        ' sender email ID
        Private mEMailFromAddress As String

        ' SMTP server name
        Private mSMTPServerName As String
#End Region

        Structure AuditingScopeInfo

            Dim IncludeSubContainers As Boolean
            Dim ContainerName As String

        End Structure

        Structure PageSettingsInfo

            Public IsLandScape As Boolean
            ''' <summary>
            ''' Margins and PaperSize are classes. Copying a PageSettingsInfo shares these two
            ''' objects rather than duplicating them.
            ''' </summary>
            Public MarginRegion As Drawing.Printing.Margins
            Public PapersSize As Drawing.Printing.PaperSize
            Public SourceName As String

        End Structure

        ''' <summary>
        ''' Returns the stored table itself. Changes the caller makes to its rows affect this task.
        ''' </summary>
        Public Property DomainTable() As DataTable
            Get
                Return mDomainTable
            End Get
            Set(ByVal value As DataTable)
                mDomainTable = value
            End Set
        End Property

        Public ReadOnly Property TaskName() As String
            Get
                Return mTaskName
            End Get
        End Property

        Public Property DomainName() As String
            Get
                Return mDomainName
            End Get
            Set(ByVal value As String)
                mDomainName = value
            End Set
        End Property

        Public Property DomainControllerName() As String
            Get
                Return mDomainControllerName
            End Get
            Set(ByVal value As String)
                mDomainControllerName = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored array, not a copy. Editing an element changes the task's scope.
        ''' </summary>
        Public Property AuditingScope() As String()
            Get
                Return mAuditingScope
            End Get
            Set(ByVal value As String())
                mAuditingScope = value
            End Set
        End Property

        ''' <summary>
        ''' Same as AuditingScope: the stored array is returned and replaced by reference.
        ''' </summary>
        Public Property IncludeSubContainers() As Boolean()
            Get
                Return Me.mIncludeSubContainers
            End Get
            Set(ByVal value As Boolean())
                Me.mIncludeSubContainers = value
            End Set
        End Property

        Public Property IncludeGPOAuditing() As Boolean
            Get
                Return mIncludeGPOAuditing
            End Get
            Set(ByVal value As Boolean)
                mIncludeGPOAuditing = value
            End Set
        End Property

        Public Property EventLogCollection() As Boolean
            Get
                Return Me.mEventLogCollection
            End Get
            Set(ByVal value As Boolean)
                Me.mEventLogCollection = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the UserName.
        ' </summary>
        Public Property UserName() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                mUserName = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the Password.
        ' </summary>
        Public Property Password() As String
            Get
                Return mPassword
            End Get
            Set(ByVal value As String)
                mPassword = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the location on the disk to save Audit report.
        ' </summary>
        Public Property ExportPath() As String
            Get
                Dim result As String = mExportPath
                Return result
            End Get
            Set(ByVal value As String)
                mExportPath = value
            End Set
        End Property
        ' <summary>
        ''''' Gets or sets the option denoting whether to export in grid or not.
        ' </summary>
        Public Property ExportReport() As Boolean
            Get
                Dim result As Boolean = Me.mExportReport
                Return result
            End Get
            Set(ByVal value As Boolean)
                Me.mExportReport = value
            End Set
        End Property
        ''' <summary>
        ''' Free text. No format value is checked here.
        ''' </summary>
        Public Property ExportFormat() As String

            Get
                Dim result As String = mExportFormat
                Return result
            End Get
            Set(ByVal value As String)
                mExportFormat = value
            End Set

        End Property

        Public Property ExportToTimeStampFolder() As Boolean
            Get
                Dim result As Boolean = Me.mExportToTimeStampFolder
                Return result
            End Get
            Set(ByVal value As Boolean)
                Me.mExportToTimeStampFolder = value
            End Set
        End Property
        ' <summary>
        ''''' Gets or sets the option denoting whether to Print in grid or not.
        ' </summary>
        Public Property PrintReport() As Boolean
            Get
                Dim result As Boolean = Me.mPrintReport
                Return result
            End Get
            Set(ByVal value As Boolean)
                Me.mPrintReport = value
            End Set
        End Property
        Public Property PrinterName() As String
            Get
                Dim result As String = Me.mPrinterName
                Return result
            End Get
            Set(ByVal value As String)
                Me.mPrinterName = value
            End Set
        End Property

        ''' <summary>
        ''' Boolean options in this class default to False, and text options to Nothing, until set.
        ''' </summary>
        Public Property EmailReport() As Boolean
            Get
                Dim result As Boolean = Me.mEmailReport
                Return result
            End Get
            Set(ByVal value As Boolean)
                Me.mEmailReport = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the EMailTo address.
        ' </summary>
        Public Property EMailToAddress() As String
            Get
                Dim result As String = Me.mEMailToAddress
                Return result
            End Get
            Set(ByVal value As String)
                Me.mEMailToAddress = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the EMail subject text.
        ' </summary>
        Public Property EMailSubjectText() As String
            Get
                Dim result As String = Me.mEMailSubjectText
                Return result
            End Get
            Set(ByVal value As String)
                Me.mEMailSubjectText = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the Email body text.
        ' </summary>
        Public Property EMailBodyText() As String
            Get
                Dim result As String = Me.mEMailBodyText
                Return result
            End Get
            Set(ByVal value As String)
                Me.mEMailBodyText = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the EMail format.
        ' </summary>

        Public Property EMailAttachFormat() As String
            Get
                Dim result As String = Me.mEMailAttachFormat
                Return result
            End Get
            Set(ByVal value As String)
                Me.mEMailAttachFormat = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets Compress the zip file.
        ' </summary>
        Public Property EMailCanCompress() As Boolean
            Get
                Dim result As Boolean = Me.mEMailCanCompress
                Return result
            End Get
            Set(ByVal value As Boolean)
                Me.mEMailCanCompress = value
            End Set
        End Property


        ' <summary>
        ''''' Gets or sets the sender emailaddress.
        ' </summary>
        Public Property EMailFromAddress() As String
            Get
                Dim result As String = Me.mEMailFromAddress
                Return result
            End Get
            Set(ByVal value As String)
                Me.mEMailFromAddress = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the SMTP server name.
        ' </summary>
        Public Property SMTPServerName() As String
            Get
                Dim result As String = Me.mSMTPServerName
                Return result
            End Get
            Set(ByVal value As String)
                Me.mSMTPServerName = value
            End Set
        End Property

    End Class

End Namespace
