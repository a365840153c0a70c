<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form5
    Inherits MetroFramework.Forms.MetroForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.AliveButton = New System.Windows.Forms.Panel()
        Me.Alive = New System.Windows.Forms.Label()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.Reboot = New System.Windows.Forms.Label()
        Me.GetUptime = New MetroFramework.Controls.MetroButton()
        Me.Minimise = New MetroFramework.Controls.MetroButton()
        Me.Helpme = New MetroFramework.Controls.MetroButton()
        Me.Button2 = New MetroFramework.Controls.MetroButton()
        Me.Button12 = New MetroFramework.Controls.MetroButton()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Eventlog = New MetroFramework.Controls.MetroButton()
        Me.RDP = New MetroFramework.Controls.MetroButton()
        Me.BrowseAppslogs = New MetroFramework.Controls.MetroButton()
        Me.CompMgmt = New MetroFramework.Controls.MetroButton()
        Me.TaskSched = New MetroFramework.Controls.MetroButton()
        Me.NSlookup = New MetroFramework.Controls.MetroButton()
        Me.NLTEST = New MetroFramework.Controls.MetroButton()
        Me.PaExec = New MetroFramework.Controls.MetroButton()
        Me.PowershellCMD = New MetroFramework.Controls.MetroButton()
        Me.ForceReboot = New MetroFramework.Controls.MetroButton()
        Me.DefragC = New MetroFramework.Controls.MetroButton()
        Me.CheckAntivirus = New MetroFramework.Controls.MetroButton()
        Me.Button11 = New MetroFramework.Controls.MetroButton()
        Me.CaptionMSIZAP = New System.Windows.Forms.Label()
        Me.TextBoxMSIZAP = New System.Windows.Forms.TextBox()
        Me.CaptionContact = New System.Windows.Forms.Label()
        Me.EmailAddress = New System.Windows.Forms.TextBox()
        Me.PhoneNumber1 = New System.Windows.Forms.TextBox()
        Me.PhoneNumber2 = New System.Windows.Forms.TextBox()
        Me.MobileNumber = New System.Windows.Forms.TextBox()
        Me.Purchase = New MetroFramework.Controls.MetroButton()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label193 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.GETpcDETAILSnow = New MetroFramework.Controls.MetroButton()
        Me.GatherBIOSInfo = New MetroFramework.Controls.MetroButton()
        Me.GatherVideoInfo = New MetroFramework.Controls.MetroButton()
        Me.GatherNetworkInfo = New MetroFramework.Controls.MetroButton()
        Me.ExportDataGridViewDetails = New MetroFramework.Controls.MetroButton()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.GetSoftwareList = New MetroFramework.Controls.MetroButton()
        Me.ExportFullSoftwareList = New MetroFramework.Controls.MetroButton()
        Me.ExportSoftwareListMSI = New MetroFramework.Controls.MetroButton()
        Me.MSIUNINSTALL = New MetroFramework.Controls.MetroButton()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.SecurityPatchesBUT = New MetroFramework.Controls.MetroButton()
        Me.OtherUpdates = New MetroFramework.Controls.MetroButton()
        Me.ExportPatches = New MetroFramework.Controls.MetroButton()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.DeleteServiceButton = New MetroFramework.Controls.MetroButton()
        Me.SetServiceStartAutomatic = New MetroFramework.Controls.MetroButton()
        Me.SetServiceStartManual = New MetroFramework.Controls.MetroButton()
        Me.SetServiceStartDisabled = New MetroFramework.Controls.MetroButton()
        Me.ExportServices = New MetroFramework.Controls.MetroButton()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.GetSCCM2 = New MetroFramework.Controls.MetroButton()
        Me.ExportSCCMhistory = New MetroFramework.Controls.MetroButton()
        Me.GETSCCM = New MetroFramework.Controls.MetroButton()
        Me.AdvertisementsUser = New MetroFramework.Controls.MetroButton()
        Me.SCCMRunningJobs = New MetroFramework.Controls.MetroButton()
        Me.GetSCCMTaskSequences = New MetroFramework.Controls.MetroButton()
        Me.SCCMMODE = New MetroFramework.Controls.MetroButton()
        Me.GetSCCMinfo = New MetroFramework.Controls.MetroButton()
        Me.ReRunAdvertMachine = New MetroFramework.Controls.MetroButton()
        Me.ReRunAdvertUser = New MetroFramework.Controls.MetroButton()
        Me.GetSCCMCacheSettings = New MetroFramework.Controls.MetroButton()
        Me.openSCCMCache = New MetroFramework.Controls.MetroButton()
        Me.ChangeCacheSizeButton = New MetroFramework.Controls.MetroButton()
        Me.ChangeCacheDirectory = New MetroFramework.Controls.MetroButton()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Button162 = New MetroFramework.Controls.MetroButton()
        Me.Button163 = New MetroFramework.Controls.MetroButton()
        Me.Button164 = New MetroFramework.Controls.MetroButton()
        Me.Button165 = New MetroFramework.Controls.MetroButton()
        Me.Button167 = New MetroFramework.Controls.MetroButton()
        Me.Button168 = New MetroFramework.Controls.MetroButton()
        Me.Button169 = New MetroFramework.Controls.MetroButton()
        Me.Button170 = New MetroFramework.Controls.MetroButton()
        Me.Button171 = New MetroFramework.Controls.MetroButton()
        Me.Button172 = New MetroFramework.Controls.MetroButton()
        Me.SCCMCertMaintTask = New MetroFramework.Controls.MetroButton()
        Me.Button173 = New MetroFramework.Controls.MetroButton()
        Me.SCCMREPAIRWMI = New MetroFramework.Controls.MetroButton()
        Me.Button9162 = New MetroFramework.Controls.MetroButton()
        Me.Button9163 = New MetroFramework.Controls.MetroButton()
        Me.Button9164 = New MetroFramework.Controls.MetroButton()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.cmdRefresh = New MetroFramework.Controls.MetroButton()
        Me.endprocessbutton = New MetroFramework.Controls.MetroButton()
        Me.Exporttaskmanager = New MetroFramework.Controls.MetroButton()
        Me.ProcessorUsage = New MetroFramework.Controls.MetroButton()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Groups = New MetroFramework.Controls.MetroButton()
        Me.Button5 = New MetroFramework.Controls.MetroButton()
        Me.userlistbutton = New MetroFramework.Controls.MetroButton()
        Me.CaptionGroupsValue1 = New System.Windows.Forms.Label()
        Me.CaptionGroupsValue2 = New System.Windows.Forms.Label()
        Me.addlocaluser = New MetroFramework.Controls.MetroButton()
        Me.removeuser = New MetroFramework.Controls.MetroButton()
        Me.adduser = New MetroFramework.Controls.MetroButton()
        Me.removelocaluser = New MetroFramework.Controls.MetroButton()
        Me.adddomaintolocal = New MetroFramework.Controls.MetroButton()
        Me.removedomainfromlocal = New MetroFramework.Controls.MetroButton()
        Me.Addlocalgroup = New MetroFramework.Controls.MetroButton()
        Me.removelocalgroup = New MetroFramework.Controls.MetroButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.DISK_DETAILS = New MetroFramework.Controls.MetroButton()
        Me.ExportDISK_DETAILS = New MetroFramework.Controls.MetroButton()
        Me.Button13 = New MetroFramework.Controls.MetroButton()
        Me.Button14 = New MetroFramework.Controls.MetroButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GetPrinters = New MetroFramework.Controls.MetroButton()
        Me.ExportUserDetails = New MetroFramework.Controls.MetroButton()
        Me.RDTReadWriteRegistry = New MetroFramework.Controls.MetroButton()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.DetectAPPV = New MetroFramework.Controls.MetroButton()
        Me.OpenAPPVlog = New MetroFramework.Controls.MetroButton()
        Me.Button66 = New MetroFramework.Controls.MetroButton()
        Me.Button3 = New MetroFramework.Controls.MetroButton()
        Me.ExportFileTypes = New MetroFramework.Controls.MetroButton()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Gather1EResults = New MetroFramework.Controls.MetroButton()
        Me.OpenNomad = New MetroFramework.Controls.MetroButton()
        Me.OpenNomadLogFile = New MetroFramework.Controls.MetroButton()
        Me.PXEFolderOpen = New MetroFramework.Controls.MetroButton()
        Me.PXElogOpen = New MetroFramework.Controls.MetroButton()
        Me.OpenTftrootImages = New MetroFramework.Controls.MetroButton()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.InstallVNC = New MetroFramework.Controls.MetroButton()
        Me.ConnectVNC = New MetroFramework.Controls.MetroButton()
        Me.CloseVNC = New MetroFramework.Controls.MetroButton()
        Me.Label191 = New System.Windows.Forms.Label()
        Me.CaptionTicket = New System.Windows.Forms.Label()
        Me.SaveEMAnumber = New MetroFramework.Controls.MetroButton()
        Me.RetrieveEMAnumber = New MetroFramework.Controls.MetroButton()
        Me.CaptionPCnumber = New System.Windows.Forms.Label()
        Me.CaptionShare = New System.Windows.Forms.Label()
        Me.torvevellistpackages = New MetroFramework.Controls.MetroButton()
        Me.CaptionPackage = New System.Windows.Forms.Label()
        Me.CaptionDriveLetter = New System.Windows.Forms.Label()
        Me.REMCOMPackageFromDOMAIN = New MetroFramework.Controls.MetroButton()
        Me.PAEXECPackageFromLocal = New MetroFramework.Controls.MetroButton()
        Me.RunAnyCommand = New MetroFramework.Controls.MetroButton()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker6 = New System.ComponentModel.BackgroundWorker()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TopPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.SoftwareMenu = New System.Windows.Forms.ContextMenuStrip()
        Me.PackageMenu = New System.Windows.Forms.ContextMenuStrip()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyGreenlnkSD = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPageRemote = New System.Windows.Forms.TabPage()
        Me.FlowRemote = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageDetails = New System.Windows.Forms.TabPage()
        Me.FlowDetails = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageSoftware = New System.Windows.Forms.TabPage()
        Me.FlowSoftware = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageUpdates = New System.Windows.Forms.TabPage()
        Me.FlowUpdates = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageServices = New System.Windows.Forms.TabPage()
        Me.FlowServices = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageSCCM = New System.Windows.Forms.TabPage()
        Me.FlowSCCM = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageSCCMActions = New System.Windows.Forms.TabPage()
        Me.FlowSCCMActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageProcesses = New System.Windows.Forms.TabPage()
        Me.FlowProcesses = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageUsers = New System.Windows.Forms.TabPage()
        Me.FlowUsers = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageDisks = New System.Windows.Forms.TabPage()
        Me.FlowDisks = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageUser = New System.Windows.Forms.TabPage()
        Me.FlowUser = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageAppV = New System.Windows.Forms.TabPage()
        Me.FlowAppV = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPage1E = New System.Windows.Forms.TabPage()
        Me.Flow1E = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageAssistance = New System.Windows.Forms.TabPage()
        Me.FlowAssistance = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageHelpdesk = New System.Windows.Forms.TabPage()
        Me.FlowHelpdesk = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPagePackages = New System.Windows.Forms.TabPage()
        Me.FlowPackages = New System.Windows.Forms.FlowLayoutPanel()
        Me.TabPageHistory = New System.Windows.Forms.TabPage()
        Me.TabPageMachineAdverts = New System.Windows.Forms.TabPage()
        Me.TabPageUserAdverts = New System.Windows.Forms.TabPage()
        Me.TabPageRunning = New System.Windows.Forms.TabPage()
        Me.TabPageTaskSequences = New System.Windows.Forms.TabPage()
        Me.ColDetails_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDetails_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col1_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col1_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col1_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8_5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8_6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9_5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col25_6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk_5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk_6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk2_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk2_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDisk2_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPrinters_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPrinters_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPrinters_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNetwork_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNetwork_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNetwork_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColODBC_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColODBC_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColODBC_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSCCMRunning_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSCCMRunning_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSCCMRunning_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSCCMRunning_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lvwProcessesColumn0 = New System.Windows.Forms.ColumnHeader()
        Me.lvwProcessesColumn1 = New System.Windows.Forms.ColumnHeader()
        Me.lvwProcessesColumn2 = New System.Windows.Forms.ColumnHeader()
        Me.lvwProcessesColumn3 = New System.Windows.Forms.ColumnHeader()
        Me.ListViewProcessorUsageColumn0 = New System.Windows.Forms.ColumnHeader()
        Me.ListViewProcessorUsageColumn1 = New System.Windows.Forms.ColumnHeader()
        Me.ListViewProcessorUsageColumn2 = New System.Windows.Forms.ColumnHeader()
        Me.Userlist = New System.Windows.Forms.ListBox()
        Me.PCnameFordetails = New System.Windows.Forms.Label()
        Me.DataGridViewDetails = New System.Windows.Forms.DataGridView()
        Me.Model = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.InstallDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PCNAME = New System.Windows.Forms.ComboBox()
        Me.BackgroundWorkerSpinner = New System.ComponentModel.BackgroundWorker()
        Me.MetroProgressBar = New MetroFramework.Controls.MetroProgressBar()
        Me.Label1172 = New System.Windows.Forms.Label()
        Me.Label1171 = New System.Windows.Forms.Label()
        Me.Label1170 = New System.Windows.Forms.Label()
        Me.Label1169 = New System.Windows.Forms.Label()
        Me.Label1168 = New System.Windows.Forms.Label()
        Me.Label1167 = New System.Windows.Forms.Label()
        Me.Label1165 = New System.Windows.Forms.Label()
        Me.Label1164 = New System.Windows.Forms.Label()
        Me.Label1163 = New System.Windows.Forms.Label()
        Me.Label9162 = New System.Windows.Forms.Label()
        Me.Label9163 = New System.Windows.Forms.Label()
        Me.Label9164 = New System.Windows.Forms.Label()
        Me.Label1173 = New System.Windows.Forms.Label()
        Me.Label1175 = New System.Windows.Forms.Label()
        Me.Label1174 = New System.Windows.Forms.Label()
        Me.Label1162 = New System.Windows.Forms.Label()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.Label225 = New System.Windows.Forms.Label()
        Me.Label227 = New System.Windows.Forms.Label()
        Me.uptime1 = New System.Windows.Forms.Label()
        Me.Inst_RemDriveLetter = New System.Windows.Forms.ComboBox()
        Me.PAEXECPackageText = New System.Windows.Forms.TextBox()
        Me.REMCOMPackageText = New System.Windows.Forms.TextBox()
        Me.TorvevelSDBOX = New System.Windows.Forms.TextBox()
        Me.SCCMProvisioningMode = New MetroFramework.Controls.MetroLabel()
        Me.ListViewProcessorUsage = New System.Windows.Forms.ListView()
        Me.DataGridViewPrinters = New System.Windows.Forms.DataGridView()
        Me.DataGridViewODBC = New System.Windows.Forms.DataGridView()
        Me.DataGridViewNetwork = New System.Windows.Forms.DataGridView()
        Me.KeyboardLayout = New System.Windows.Forms.Label()
        Me.tnsadmin = New System.Windows.Forms.Label()
        Me.DefaultPrinter = New System.Windows.Forms.Label()
        Me.DataGridViewSCCMRunning = New System.Windows.Forms.DataGridView()
        Me.Runningstate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.userdomainComboBox = New System.Windows.Forms.ComboBox()
        Me.TorvevelSDDirectory = New System.Windows.Forms.ComboBox()
        Me.SaveEMAdetails = New MetroFramework.Controls.MetroTextBox()
        Me.PCnumber = New MetroFramework.Controls.MetroTextBox()
        Me.SaveEMAnumberCombo = New System.Windows.Forms.ComboBox()
        Me.Anycommand = New System.Windows.Forms.TextBox()
        Me.DataGridView6 = New System.Windows.Forms.DataGridView()
        Me.AdvertNameUser = New System.Windows.Forms.Label()
        Me.PkgIDUser = New System.Windows.Forms.Label()
        Me.AdvIDUser = New System.Windows.Forms.Label()
        Me.DataGridView25 = New System.Windows.Forms.DataGridView()
        Me.Host = New System.Windows.Forms.Label()
        Me.groupview1 = New System.Windows.Forms.ListBox()
        Me.userview1 = New System.Windows.Forms.ListBox()
        Me.lvwProcesses = New System.Windows.Forms.ListView()
        Me.DataGridView9 = New System.Windows.Forms.DataGridView()
        Me.GROUPSVALUE2 = New MetroFramework.Controls.MetroTextBox()
        Me.GROUPSVALUE1 = New MetroFramework.Controls.MetroTextBox()
        Me.PurchaseAmount = New MetroFramework.Controls.MetroComboBox()
        Me.DataGridViewDisk2 = New System.Windows.Forms.DataGridView()
        Me.SerialNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TotalPhysicalMemoryDetails = New System.Windows.Forms.Label()
        Me.PagefileDetails = New System.Windows.Forms.Label()
        Me.DataGridViewDisk = New System.Windows.Forms.DataGridView()
        Me.FreeSpace = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridView11 = New System.Windows.Forms.DataGridView()
        Me.SCCMCacheLabel = New System.Windows.Forms.Label()
        Me.GreenlnkSD = New System.Windows.Forms.ListBox()
        Me.GreenlnkSDBOX = New System.Windows.Forms.TextBox()
        Me.DataGridView10 = New System.Windows.Forms.DataGridView()
        Me.Status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextBox1 = New MetroFramework.Controls.MetroTextBox()
        Me.UpdatesLabel = New MetroFramework.Controls.MetroLabel()
        Me.Drive = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridView7 = New System.Windows.Forms.DataGridView()
        Me.ServiceNameSelected = New System.Windows.Forms.TextBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.AdvertNameMachine = New System.Windows.Forms.Label()
        Me.PkgIDMachine = New System.Windows.Forms.Label()
        Me.AdvIDMachine = New System.Windows.Forms.Label()
        Me.DataGridView8 = New System.Windows.Forms.DataGridView()
        Me.AdvID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StopService = New MetroFramework.Controls.MetroButton()
        Me.PXEProductVersionValue = New System.Windows.Forms.Label()
        Me.PXEServiceValue = New System.Windows.Forms.Label()
        Me.IPsubnetValue = New System.Windows.Forms.Label()
        Me.IPAddressValue = New System.Windows.Forms.Label()
        Me.NomadProductVersionValue = New System.Windows.Forms.Label()
        Me.NomadServiceValue = New System.Windows.Forms.Label()
        Me.NomadFolderSizeValue = New System.Windows.Forms.Label()
        Me.FileTypes = New System.Windows.Forms.ListBox()
        Me.CacheDirectoryChange = New System.Windows.Forms.TextBox()
        Me.CacheChangeSize = New System.Windows.Forms.TextBox()
        Me.StartService = New MetroFramework.Controls.MetroButton()
        Me.TorvevelSD = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        Me.ColDetails_0.HeaderText = "Property"
        Me.ColDetails_0.Name = "ColDetails_0"
        Me.ColDetails_1.HeaderText = "Value"
        Me.ColDetails_1.Name = "ColDetails_1"
        Me.Col1_0.HeaderText = "Name"
        Me.Col1_0.Name = "Col1_0"
        Me.Col1_1.HeaderText = "Version"
        Me.Col1_1.Name = "Col1_1"
        Me.InstallDate.HeaderText = "Install Date"
        Me.InstallDate.Name = "InstallDate"
        Me.Col1_3.HeaderText = "Product Code"
        Me.Col1_3.Name = "Col1_3"
        Me.Col6_0.HeaderText = "Name"
        Me.Col6_0.Name = "Col6_0"
        Me.Col6_1.HeaderText = "Version"
        Me.Col6_1.Name = "Col6_1"
        Me.Col6_2.HeaderText = "Install Date"
        Me.Col6_2.Name = "Col6_2"
        Me.Col6_3.HeaderText = "Product Code"
        Me.Col6_3.Name = "Col6_3"
        Me.Col7_0.HeaderText = "Name"
        Me.Col7_0.Name = "Col7_0"
        Me.Col7_1.HeaderText = "Display Name"
        Me.Col7_1.Name = "Col7_1"
        Me.Col7_2.HeaderText = "State"
        Me.Col7_2.Name = "Col7_2"
        Me.Col7_3.HeaderText = "Start Mode"
        Me.Col7_3.Name = "Col7_3"
        Me.AdvID.HeaderText = "Advert ID"
        Me.AdvID.Name = "AdvID"
        Me.Col8_1.HeaderText = "Package ID"
        Me.Col8_1.Name = "Col8_1"
        Me.Col8_2.HeaderText = "Package Name"
        Me.Col8_2.Name = "Col8_2"
        Me.Col8_3.HeaderText = "Content Size"
        Me.Col8_3.Name = "Col8_3"
        Me.Col8_4.HeaderText = "Source Version"
        Me.Col8_4.Name = "Col8_4"
        Me.Col8_5.HeaderText = "Program Name"
        Me.Col8_5.Name = "Col8_5"
        Me.Col8_6.HeaderText = "Command Line"
        Me.Col8_6.Name = "Col8_6"
        Me.Col9_0.HeaderText = "Package ID"
        Me.Col9_0.Name = "Col9_0"
        Me.Col9_1.HeaderText = "Program ID"
        Me.Col9_1.Name = "Col9_1"
        Me.Col9_2.HeaderText = "Run Start Time"
        Me.Col9_2.Name = "Col9_2"
        Me.Status.HeaderText = "State"
        Me.Status.Name = "Status"
        Me.Col9_4.HeaderText = "Result Code"
        Me.Col9_4.Name = "Col9_4"
        Me.Col9_5.HeaderText = "Result Reason"
        Me.Col9_5.Name = "Col9_5"
        Me.Col10_0.HeaderText = "Update"
        Me.Col10_0.Name = "Col10_0"
        Me.Col10_1.HeaderText = "Installed On"
        Me.Col10_1.Name = "Col10_1"
        Me.Col10_2.HeaderText = "Description"
        Me.Col10_2.Name = "Col10_2"
        Me.Col10_3.HeaderText = "Caption"
        Me.Col10_3.Name = "Col10_3"
        Me.Col11_0.HeaderText = "Advert ID"
        Me.Col11_0.Name = "Col11_0"
        Me.Col11_1.HeaderText = "Package ID"
        Me.Col11_1.Name = "Col11_1"
        Me.Col11_2.HeaderText = "Package Name"
        Me.Col11_2.Name = "Col11_2"
        Me.Col11_3.HeaderText = "Published"
        Me.Col11_3.Name = "Col11_3"
        Me.Col25_0.HeaderText = "Advert ID"
        Me.Col25_0.Name = "Col25_0"
        Me.Col25_1.HeaderText = "Package ID"
        Me.Col25_1.Name = "Col25_1"
        Me.Col25_2.HeaderText = "Package Name"
        Me.Col25_2.Name = "Col25_2"
        Me.Col25_3.HeaderText = "Content Size"
        Me.Col25_3.Name = "Col25_3"
        Me.Col25_4.HeaderText = "Source Version"
        Me.Col25_4.Name = "Col25_4"
        Me.Col25_5.HeaderText = "Program Name"
        Me.Col25_5.Name = "Col25_5"
        Me.Col25_6.HeaderText = "User"
        Me.Col25_6.Name = "Col25_6"
        Me.Drive.HeaderText = "Drive"
        Me.Drive.Name = "Drive"
        Me.ColDisk_1.HeaderText = "Type"
        Me.ColDisk_1.Name = "ColDisk_1"
        Me.ColDisk_2.HeaderText = "Size (GB)"
        Me.ColDisk_2.Name = "ColDisk_2"
        Me.FreeSpace.HeaderText = "Free (GB)"
        Me.FreeSpace.Name = "FreeSpace"
        Me.ColDisk_4.HeaderText = "Used (GB)"
        Me.ColDisk_4.Name = "ColDisk_4"
        Me.ColDisk_5.HeaderText = "Free %"
        Me.ColDisk_5.Name = "ColDisk_5"
        Me.ColDisk_6.HeaderText = "Used %"
        Me.ColDisk_6.Name = "ColDisk_6"
        Me.ColDisk2_0.HeaderText = "Disk"
        Me.ColDisk2_0.Name = "ColDisk2_0"
        Me.Model.HeaderText = "Model"
        Me.Model.Name = "Model"
        Me.SerialNumber.HeaderText = "Serial Number"
        Me.SerialNumber.Name = "SerialNumber"
        Me.ColDisk2_3.HeaderText = "Size (GB)"
        Me.ColDisk2_3.Name = "ColDisk2_3"
        Me.ColDisk2_4.HeaderText = "Partitions"
        Me.ColDisk2_4.Name = "ColDisk2_4"
        Me.ColPrinters_0.HeaderText = "Host"
        Me.ColPrinters_0.Name = "ColPrinters_0"
        Me.ColPrinters_1.HeaderText = "User"
        Me.ColPrinters_1.Name = "ColPrinters_1"
        Me.ColPrinters_2.HeaderText = "Printer"
        Me.ColPrinters_2.Name = "ColPrinters_2"
        Me.ColNetwork_0.HeaderText = "User"
        Me.ColNetwork_0.Name = "ColNetwork_0"
        Me.ColNetwork_1.HeaderText = "Drive"
        Me.ColNetwork_1.Name = "ColNetwork_1"
        Me.ColNetwork_2.HeaderText = "Remote Path"
        Me.ColNetwork_2.Name = "ColNetwork_2"
        Me.ColODBC_0.HeaderText = "User"
        Me.ColODBC_0.Name = "ColODBC_0"
        Me.ColODBC_1.HeaderText = "DSN"
        Me.ColODBC_1.Name = "ColODBC_1"
        Me.ColODBC_2.HeaderText = "Driver"
        Me.ColODBC_2.Name = "ColODBC_2"
        Me.ColSCCMRunning_0.HeaderText = "Advert ID"
        Me.ColSCCMRunning_0.Name = "ColSCCMRunning_0"
        Me.ColSCCMRunning_1.HeaderText = "Content ID"
        Me.ColSCCMRunning_1.Name = "ColSCCMRunning_1"
        Me.ColSCCMRunning_2.HeaderText = "Program ID"
        Me.ColSCCMRunning_2.Name = "ColSCCMRunning_2"
        Me.ColSCCMRunning_3.HeaderText = "State"
        Me.ColSCCMRunning_3.Name = "ColSCCMRunning_3"
        Me.Runningstate.HeaderText = "Running State"
        Me.Runningstate.Name = "Runningstate"
        Me.lvwProcessesColumn0.Text = "Name"
        Me.lvwProcessesColumn0.Width = 300
        Me.lvwProcessesColumn1.Text = "Process ID"
        Me.lvwProcessesColumn1.Width = 120
        Me.lvwProcessesColumn2.Text = "Owner"
        Me.lvwProcessesColumn2.Width = 300
        Me.lvwProcessesColumn3.Text = "Path"
        Me.lvwProcessesColumn3.Width = 300
        Me.ListViewProcessorUsageColumn0.Text = "Name"
        Me.ListViewProcessorUsageColumn0.Width = 300
        Me.ListViewProcessorUsageColumn1.Text = "Process ID"
        Me.ListViewProcessorUsageColumn1.Width = 120
        Me.ListViewProcessorUsageColumn2.Text = "% Processor Time"
        Me.ListViewProcessorUsageColumn2.Width = 120
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.AutoSize = True
        Me.TopPanel.Name = "TopPanel"
        Me.PCNAME.Name = "PCNAME"
        Me.PCNAME.Width = 200
        Me.TopPanel.Controls.Add(Me.PCNAME)
        Me.AliveButton.Name = "AliveButton"
        Me.TopPanel.Controls.Add(Me.AliveButton)
        Me.Alive.Name = "Alive"
        Me.Alive.AutoSize = True
        Me.Alive.Text = " "
        Me.TopPanel.Controls.Add(Me.Alive)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.TopPanel.Controls.Add(Me.ProgressBar2)
        Me.Host.Name = "Host"
        Me.Host.AutoSize = True
        Me.Host.Text = " "
        Me.TopPanel.Controls.Add(Me.Host)
        Me.Reboot.Name = "Reboot"
        Me.Reboot.AutoSize = True
        Me.Reboot.Text = " "
        Me.TopPanel.Controls.Add(Me.Reboot)
        Me.GetUptime.Name = "GetUptime"
        Me.GetUptime.AutoSize = True
        Me.GetUptime.Text = "Last boot"
        Me.TopPanel.Controls.Add(Me.GetUptime)
        Me.uptime1.Name = "uptime1"
        Me.uptime1.AutoSize = True
        Me.uptime1.Text = " "
        Me.TopPanel.Controls.Add(Me.uptime1)
        Me.userdomainComboBox.Name = "userdomainComboBox"
        Me.userdomainComboBox.Width = 220
        Me.TopPanel.Controls.Add(Me.userdomainComboBox)
        Me.MetroProgressBar.Name = "MetroProgressBar"
        Me.TopPanel.Controls.Add(Me.MetroProgressBar)
        Me.Minimise.Name = "Minimise"
        Me.Minimise.AutoSize = True
        Me.Minimise.Text = "Minimise"
        Me.TopPanel.Controls.Add(Me.Minimise)
        Me.Helpme.Name = "Helpme"
        Me.Helpme.AutoSize = True
        Me.Helpme.Text = "Help"
        Me.TopPanel.Controls.Add(Me.Helpme)
        Me.Button2.Name = "Button2"
        Me.Button2.AutoSize = True
        Me.Button2.Text = "Screen capture"
        Me.TopPanel.Controls.Add(Me.Button2)
        Me.Button12.Name = "Button12"
        Me.Button12.AutoSize = True
        Me.Button12.Text = "Screen capture (2)"
        Me.TopPanel.Controls.Add(Me.Button12)
        Me.AliveButton.Size = New System.Drawing.Size(24, 24)
        Me.AliveButton.BackColor = System.Drawing.Color.White
        Me.MetroProgressBar.Visible = False
        Me.PCNAME.Text = ""
        Me.Alive.Text = ""
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Name = "TabControl1"
        Me.FlowRemote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowRemote.AutoScroll = True
        Me.FlowRemote.Name = "FlowRemote"
        Me.Label50.Name = "Label50"
        Me.Label50.AutoSize = True
        Me.Label50.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label50)
        Me.FlowRemote.SetFlowBreak(Me.Label50, True)
        Me.Eventlog.Name = "Eventlog"
        Me.Eventlog.AutoSize = True
        Me.Eventlog.Text = "Event Viewer"
        Me.FlowRemote.Controls.Add(Me.Eventlog)
        Me.RDP.Name = "RDP"
        Me.RDP.AutoSize = True
        Me.RDP.Text = "Remote Desktop"
        Me.FlowRemote.Controls.Add(Me.RDP)
        Me.BrowseAppslogs.Name = "BrowseAppslogs"
        Me.BrowseAppslogs.AutoSize = True
        Me.BrowseAppslogs.Text = "Open C$"
        Me.FlowRemote.Controls.Add(Me.BrowseAppslogs)
        Me.CompMgmt.Name = "CompMgmt"
        Me.CompMgmt.AutoSize = True
        Me.CompMgmt.Text = "Computer Management"
        Me.FlowRemote.Controls.Add(Me.CompMgmt)
        Me.TaskSched.Name = "TaskSched"
        Me.TaskSched.AutoSize = True
        Me.TaskSched.Text = "Task Scheduler"
        Me.FlowRemote.Controls.Add(Me.TaskSched)
        Me.NSlookup.Name = "NSlookup"
        Me.NSlookup.AutoSize = True
        Me.NSlookup.Text = "nslookup"
        Me.FlowRemote.Controls.Add(Me.NSlookup)
        Me.NLTEST.Name = "NLTEST"
        Me.NLTEST.AutoSize = True
        Me.NLTEST.Text = "nltest secure channel"
        Me.FlowRemote.Controls.Add(Me.NLTEST)
        Me.PaExec.Name = "PaExec"
        Me.PaExec.AutoSize = True
        Me.PaExec.Text = "PAExec cmd"
        Me.FlowRemote.Controls.Add(Me.PaExec)
        Me.PowershellCMD.Name = "PowershellCMD"
        Me.PowershellCMD.AutoSize = True
        Me.PowershellCMD.Text = "PowerShell"
        Me.FlowRemote.Controls.Add(Me.PowershellCMD)
        Me.FlowRemote.SetFlowBreak(Me.PowershellCMD, True)
        Me.ForceReboot.Name = "ForceReboot"
        Me.ForceReboot.AutoSize = True
        Me.ForceReboot.Text = "Force restart"
        Me.FlowRemote.Controls.Add(Me.ForceReboot)
        Me.DefragC.Name = "DefragC"
        Me.DefragC.AutoSize = True
        Me.DefragC.Text = "Defrag C:"
        Me.FlowRemote.Controls.Add(Me.DefragC)
        Me.CheckAntivirus.Name = "CheckAntivirus"
        Me.CheckAntivirus.AutoSize = True
        Me.CheckAntivirus.Text = "Antivirus"
        Me.FlowRemote.Controls.Add(Me.CheckAntivirus)
        Me.Button11.Name = "Button11"
        Me.Button11.AutoSize = True
        Me.Button11.Text = "Office 2003 SP2 source fix"
        Me.FlowRemote.Controls.Add(Me.Button11)
        Me.FlowRemote.SetFlowBreak(Me.Button11, True)
        Me.CaptionMSIZAP.Name = "CaptionMSIZAP"
        Me.CaptionMSIZAP.AutoSize = True
        Me.CaptionMSIZAP.Text = "MSIZAP:"
        Me.FlowRemote.Controls.Add(Me.CaptionMSIZAP)
        Me.TextBoxMSIZAP.Name = "TextBoxMSIZAP"
        Me.TextBoxMSIZAP.Width = 560
        Me.FlowRemote.Controls.Add(Me.TextBoxMSIZAP)
        Me.FlowRemote.SetFlowBreak(Me.TextBoxMSIZAP, True)
        Me.CaptionContact.Name = "CaptionContact"
        Me.CaptionContact.AutoSize = True
        Me.CaptionContact.Text = "E-mail / phones / mobile:"
        Me.FlowRemote.Controls.Add(Me.CaptionContact)
        Me.EmailAddress.Name = "EmailAddress"
        Me.EmailAddress.Width = 220
        Me.FlowRemote.Controls.Add(Me.EmailAddress)
        Me.PhoneNumber1.Name = "PhoneNumber1"
        Me.PhoneNumber1.Width = 120
        Me.FlowRemote.Controls.Add(Me.PhoneNumber1)
        Me.PhoneNumber2.Name = "PhoneNumber2"
        Me.PhoneNumber2.Width = 120
        Me.FlowRemote.Controls.Add(Me.PhoneNumber2)
        Me.MobileNumber.Name = "MobileNumber"
        Me.MobileNumber.Width = 120
        Me.FlowRemote.Controls.Add(Me.MobileNumber)
        Me.FlowRemote.SetFlowBreak(Me.MobileNumber, True)
        Me.PurchaseAmount.Name = "PurchaseAmount"
        Me.PurchaseAmount.Width = 200
        Me.FlowRemote.Controls.Add(Me.PurchaseAmount)
        Me.Purchase.Name = "Purchase"
        Me.Purchase.AutoSize = True
        Me.Purchase.Text = "Purchase"
        Me.FlowRemote.Controls.Add(Me.Purchase)
        Me.FlowRemote.SetFlowBreak(Me.Purchase, True)
        Me.Label63.Name = "Label63"
        Me.Label63.AutoSize = True
        Me.Label63.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label63)
        Me.Label15.Name = "Label15"
        Me.Label15.AutoSize = True
        Me.Label15.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label15)
        Me.Label19.Name = "Label19"
        Me.Label19.AutoSize = True
        Me.Label19.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label19)
        Me.Label48.Name = "Label48"
        Me.Label48.AutoSize = True
        Me.Label48.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label48)
        Me.Label30.Name = "Label30"
        Me.Label30.AutoSize = True
        Me.Label30.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label30)
        Me.Label193.Name = "Label193"
        Me.Label193.AutoSize = True
        Me.Label193.Text = " "
        Me.FlowRemote.Controls.Add(Me.Label193)
        Me.TabPageRemote.Name = "TabPageRemote"
        Me.TabPageRemote.Text = "Remote"
        Me.TabPageRemote.Controls.Add(Me.FlowRemote)
        Me.TabControl1.TabPages.Add(Me.TabPageRemote)
        Me.FlowDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowDetails.AutoScroll = True
        Me.FlowDetails.Name = "FlowDetails"
        Me.Label51.Name = "Label51"
        Me.Label51.AutoSize = True
        Me.Label51.Text = " "
        Me.FlowDetails.Controls.Add(Me.Label51)
        Me.PCnameFordetails.Name = "PCnameFordetails"
        Me.PCnameFordetails.AutoSize = True
        Me.PCnameFordetails.Text = " "
        Me.FlowDetails.Controls.Add(Me.PCnameFordetails)
        Me.FlowDetails.SetFlowBreak(Me.PCnameFordetails, True)
        Me.GETpcDETAILSnow.Name = "GETpcDETAILSnow"
        Me.GETpcDETAILSnow.AutoSize = True
        Me.GETpcDETAILSnow.Text = "PC details"
        Me.FlowDetails.Controls.Add(Me.GETpcDETAILSnow)
        Me.GatherBIOSInfo.Name = "GatherBIOSInfo"
        Me.GatherBIOSInfo.AutoSize = True
        Me.GatherBIOSInfo.Text = "BIOS"
        Me.FlowDetails.Controls.Add(Me.GatherBIOSInfo)
        Me.GatherVideoInfo.Name = "GatherVideoInfo"
        Me.GatherVideoInfo.AutoSize = True
        Me.GatherVideoInfo.Text = "Video"
        Me.FlowDetails.Controls.Add(Me.GatherVideoInfo)
        Me.GatherNetworkInfo.Name = "GatherNetworkInfo"
        Me.GatherNetworkInfo.AutoSize = True
        Me.GatherNetworkInfo.Text = "Network adapter"
        Me.FlowDetails.Controls.Add(Me.GatherNetworkInfo)
        Me.ExportDataGridViewDetails.Name = "ExportDataGridViewDetails"
        Me.ExportDataGridViewDetails.AutoSize = True
        Me.ExportDataGridViewDetails.Text = "Export"
        Me.FlowDetails.Controls.Add(Me.ExportDataGridViewDetails)
        Me.FlowDetails.SetFlowBreak(Me.ExportDataGridViewDetails, True)
        Me.DataGridViewDetails.Name = "DataGridViewDetails"
        Me.DataGridViewDetails.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewDetails.AllowUserToAddRows = False
        Me.DataGridViewDetails.ReadOnly = True
        Me.DataGridViewDetails.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewDetails.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColDetails_0, Me.ColDetails_1})
        Me.FlowDetails.Controls.Add(Me.DataGridViewDetails)
        Me.TabPageDetails.Name = "TabPageDetails"
        Me.TabPageDetails.Text = "Details"
        Me.TabPageDetails.Controls.Add(Me.FlowDetails)
        Me.TabControl1.TabPages.Add(Me.TabPageDetails)
        Me.FlowSoftware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowSoftware.AutoScroll = True
        Me.FlowSoftware.Name = "FlowSoftware"
        Me.Label52.Name = "Label52"
        Me.Label52.AutoSize = True
        Me.Label52.Text = " "
        Me.FlowSoftware.Controls.Add(Me.Label52)
        Me.FlowSoftware.SetFlowBreak(Me.Label52, True)
        Me.GetSoftwareList.Name = "GetSoftwareList"
        Me.GetSoftwareList.AutoSize = True
        Me.GetSoftwareList.Text = "Installed software"
        Me.FlowSoftware.Controls.Add(Me.GetSoftwareList)
        Me.ExportFullSoftwareList.Name = "ExportFullSoftwareList"
        Me.ExportFullSoftwareList.AutoSize = True
        Me.ExportFullSoftwareList.Text = "Export software"
        Me.FlowSoftware.Controls.Add(Me.ExportFullSoftwareList)
        Me.ExportSoftwareListMSI.Name = "ExportSoftwareListMSI"
        Me.ExportSoftwareListMSI.AutoSize = True
        Me.ExportSoftwareListMSI.Text = "Export MSI list"
        Me.FlowSoftware.Controls.Add(Me.ExportSoftwareListMSI)
        Me.FlowSoftware.SetFlowBreak(Me.ExportSoftwareListMSI, True)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Width = 560
        Me.FlowSoftware.Controls.Add(Me.TextBox1)
        Me.MSIUNINSTALL.Name = "MSIUNINSTALL"
        Me.MSIUNINSTALL.AutoSize = True
        Me.MSIUNINSTALL.Text = "Uninstall"
        Me.FlowSoftware.Controls.Add(Me.MSIUNINSTALL)
        Me.FlowSoftware.SetFlowBreak(Me.MSIUNINSTALL, True)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col1_0, Me.Col1_1, Me.InstallDate, Me.Col1_3})
        Me.FlowSoftware.Controls.Add(Me.DataGridView1)
        Me.FlowSoftware.SetFlowBreak(Me.DataGridView1, True)
        Me.DataGridView6.Name = "DataGridView6"
        Me.DataGridView6.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView6.AllowUserToAddRows = False
        Me.DataGridView6.ReadOnly = True
        Me.DataGridView6.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView6.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col6_0, Me.Col6_1, Me.Col6_2, Me.Col6_3})
        Me.FlowSoftware.Controls.Add(Me.DataGridView6)
        Me.TabPageSoftware.Name = "TabPageSoftware"
        Me.TabPageSoftware.Text = "Software"
        Me.TabPageSoftware.Controls.Add(Me.FlowSoftware)
        Me.TabControl1.TabPages.Add(Me.TabPageSoftware)
        Me.FlowUpdates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowUpdates.AutoScroll = True
        Me.FlowUpdates.Name = "FlowUpdates"
        Me.Label53.Name = "Label53"
        Me.Label53.AutoSize = True
        Me.Label53.Text = " "
        Me.FlowUpdates.Controls.Add(Me.Label53)
        Me.FlowUpdates.SetFlowBreak(Me.Label53, True)
        Me.SecurityPatchesBUT.Name = "SecurityPatchesBUT"
        Me.SecurityPatchesBUT.AutoSize = True
        Me.SecurityPatchesBUT.Text = "Windows updates"
        Me.FlowUpdates.Controls.Add(Me.SecurityPatchesBUT)
        Me.OtherUpdates.Name = "OtherUpdates"
        Me.OtherUpdates.AutoSize = True
        Me.OtherUpdates.Text = "Other updates"
        Me.FlowUpdates.Controls.Add(Me.OtherUpdates)
        Me.ExportPatches.Name = "ExportPatches"
        Me.ExportPatches.AutoSize = True
        Me.ExportPatches.Text = "Export"
        Me.FlowUpdates.Controls.Add(Me.ExportPatches)
        Me.UpdatesLabel.Name = "UpdatesLabel"
        Me.UpdatesLabel.AutoSize = True
        Me.UpdatesLabel.Text = " "
        Me.FlowUpdates.Controls.Add(Me.UpdatesLabel)
        Me.FlowUpdates.SetFlowBreak(Me.UpdatesLabel, True)
        Me.DataGridView10.Name = "DataGridView10"
        Me.DataGridView10.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView10.AllowUserToAddRows = False
        Me.DataGridView10.ReadOnly = True
        Me.DataGridView10.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView10.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col10_0, Me.Col10_1, Me.Col10_2, Me.Col10_3})
        Me.FlowUpdates.Controls.Add(Me.DataGridView10)
        Me.TabPageUpdates.Name = "TabPageUpdates"
        Me.TabPageUpdates.Text = "Updates"
        Me.TabPageUpdates.Controls.Add(Me.FlowUpdates)
        Me.TabControl1.TabPages.Add(Me.TabPageUpdates)
        Me.FlowServices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowServices.AutoScroll = True
        Me.FlowServices.Name = "FlowServices"
        Me.Label54.Name = "Label54"
        Me.Label54.AutoSize = True
        Me.Label54.Text = " "
        Me.FlowServices.Controls.Add(Me.Label54)
        Me.FlowServices.SetFlowBreak(Me.Label54, True)
        Me.ServiceNameSelected.Name = "ServiceNameSelected"
        Me.ServiceNameSelected.Width = 200
        Me.FlowServices.Controls.Add(Me.ServiceNameSelected)
        Me.StopService.Name = "StopService"
        Me.StopService.AutoSize = True
        Me.StopService.Text = "Stop"
        Me.FlowServices.Controls.Add(Me.StopService)
        Me.StartService.Name = "StartService"
        Me.StartService.AutoSize = True
        Me.StartService.Text = "Start"
        Me.FlowServices.Controls.Add(Me.StartService)
        Me.DeleteServiceButton.Name = "DeleteServiceButton"
        Me.DeleteServiceButton.AutoSize = True
        Me.DeleteServiceButton.Text = "Stop and delete"
        Me.FlowServices.Controls.Add(Me.DeleteServiceButton)
        Me.SetServiceStartAutomatic.Name = "SetServiceStartAutomatic"
        Me.SetServiceStartAutomatic.AutoSize = True
        Me.SetServiceStartAutomatic.Text = "Automatic"
        Me.FlowServices.Controls.Add(Me.SetServiceStartAutomatic)
        Me.SetServiceStartManual.Name = "SetServiceStartManual"
        Me.SetServiceStartManual.AutoSize = True
        Me.SetServiceStartManual.Text = "Manual"
        Me.FlowServices.Controls.Add(Me.SetServiceStartManual)
        Me.SetServiceStartDisabled.Name = "SetServiceStartDisabled"
        Me.SetServiceStartDisabled.AutoSize = True
        Me.SetServiceStartDisabled.Text = "Disabled"
        Me.FlowServices.Controls.Add(Me.SetServiceStartDisabled)
        Me.ExportServices.Name = "ExportServices"
        Me.ExportServices.AutoSize = True
        Me.ExportServices.Text = "Export"
        Me.FlowServices.Controls.Add(Me.ExportServices)
        Me.FlowServices.SetFlowBreak(Me.ExportServices, True)
        Me.DataGridView7.Name = "DataGridView7"
        Me.DataGridView7.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView7.AllowUserToAddRows = False
        Me.DataGridView7.ReadOnly = True
        Me.DataGridView7.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView7.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col7_0, Me.Col7_1, Me.Col7_2, Me.Col7_3})
        Me.FlowServices.Controls.Add(Me.DataGridView7)
        Me.TabPageServices.Name = "TabPageServices"
        Me.TabPageServices.Text = "Services"
        Me.TabPageServices.Controls.Add(Me.FlowServices)
        Me.TabControl1.TabPages.Add(Me.TabPageServices)
        Me.FlowSCCM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowSCCM.AutoScroll = True
        Me.FlowSCCM.Name = "FlowSCCM"
        Me.Label55.Name = "Label55"
        Me.Label55.AutoSize = True
        Me.Label55.Text = " "
        Me.FlowSCCM.Controls.Add(Me.Label55)
        Me.FlowSCCM.SetFlowBreak(Me.Label55, True)
        Me.GetSCCM2.Name = "GetSCCM2"
        Me.GetSCCM2.AutoSize = True
        Me.GetSCCM2.Text = "Execution history"
        Me.FlowSCCM.Controls.Add(Me.GetSCCM2)
        Me.ExportSCCMhistory.Name = "ExportSCCMhistory"
        Me.ExportSCCMhistory.AutoSize = True
        Me.ExportSCCMhistory.Text = "Export history"
        Me.FlowSCCM.Controls.Add(Me.ExportSCCMhistory)
        Me.GETSCCM.Name = "GETSCCM"
        Me.GETSCCM.AutoSize = True
        Me.GETSCCM.Text = "Machine adverts"
        Me.FlowSCCM.Controls.Add(Me.GETSCCM)
        Me.AdvertisementsUser.Name = "AdvertisementsUser"
        Me.AdvertisementsUser.AutoSize = True
        Me.AdvertisementsUser.Text = "User adverts"
        Me.FlowSCCM.Controls.Add(Me.AdvertisementsUser)
        Me.SCCMRunningJobs.Name = "SCCMRunningJobs"
        Me.SCCMRunningJobs.AutoSize = True
        Me.SCCMRunningJobs.Text = "Running jobs"
        Me.FlowSCCM.Controls.Add(Me.SCCMRunningJobs)
        Me.GetSCCMTaskSequences.Name = "GetSCCMTaskSequences"
        Me.GetSCCMTaskSequences.AutoSize = True
        Me.GetSCCMTaskSequences.Text = "Task sequences"
        Me.FlowSCCM.Controls.Add(Me.GetSCCMTaskSequences)
        Me.SCCMMODE.Name = "SCCMMODE"
        Me.SCCMMODE.AutoSize = True
        Me.SCCMMODE.Text = "Provisioning mode"
        Me.FlowSCCM.Controls.Add(Me.SCCMMODE)
        Me.SCCMProvisioningMode.Name = "SCCMProvisioningMode"
        Me.SCCMProvisioningMode.AutoSize = True
        Me.SCCMProvisioningMode.Text = " "
        Me.FlowSCCM.Controls.Add(Me.SCCMProvisioningMode)
        Me.GetSCCMinfo.Name = "GetSCCMinfo"
        Me.GetSCCMinfo.AutoSize = True
        Me.GetSCCMinfo.Text = "Site code and version"
        Me.FlowSCCM.Controls.Add(Me.GetSCCMinfo)
        Me.FlowSCCM.SetFlowBreak(Me.GetSCCMinfo, True)
        Me.ReRunAdvertMachine.Name = "ReRunAdvertMachine"
        Me.ReRunAdvertMachine.AutoSize = True
        Me.ReRunAdvertMachine.Text = "Rerun machine advert"
        Me.FlowSCCM.Controls.Add(Me.ReRunAdvertMachine)
        Me.AdvIDMachine.Name = "AdvIDMachine"
        Me.AdvIDMachine.AutoSize = True
        Me.AdvIDMachine.Text = "AdvID"
        Me.FlowSCCM.Controls.Add(Me.AdvIDMachine)
        Me.PkgIDMachine.Name = "PkgIDMachine"
        Me.PkgIDMachine.AutoSize = True
        Me.PkgIDMachine.Text = "PkgID"
        Me.FlowSCCM.Controls.Add(Me.PkgIDMachine)
        Me.AdvertNameMachine.Name = "AdvertNameMachine"
        Me.AdvertNameMachine.AutoSize = True
        Me.AdvertNameMachine.Text = "AdvertName"
        Me.FlowSCCM.Controls.Add(Me.AdvertNameMachine)
        Me.FlowSCCM.SetFlowBreak(Me.AdvertNameMachine, True)
        Me.ReRunAdvertUser.Name = "ReRunAdvertUser"
        Me.ReRunAdvertUser.AutoSize = True
        Me.ReRunAdvertUser.Text = "Rerun user advert"
        Me.FlowSCCM.Controls.Add(Me.ReRunAdvertUser)
        Me.AdvIDUser.Name = "AdvIDUser"
        Me.AdvIDUser.AutoSize = True
        Me.AdvIDUser.Text = "AdvID"
        Me.FlowSCCM.Controls.Add(Me.AdvIDUser)
        Me.PkgIDUser.Name = "PkgIDUser"
        Me.PkgIDUser.AutoSize = True
        Me.PkgIDUser.Text = "PkgID"
        Me.FlowSCCM.Controls.Add(Me.PkgIDUser)
        Me.AdvertNameUser.Name = "AdvertNameUser"
        Me.AdvertNameUser.AutoSize = True
        Me.AdvertNameUser.Text = "AdvertName"
        Me.FlowSCCM.Controls.Add(Me.AdvertNameUser)
        Me.FlowSCCM.SetFlowBreak(Me.AdvertNameUser, True)
        Me.GetSCCMCacheSettings.Name = "GetSCCMCacheSettings"
        Me.GetSCCMCacheSettings.AutoSize = True
        Me.GetSCCMCacheSettings.Text = "Cache settings"
        Me.FlowSCCM.Controls.Add(Me.GetSCCMCacheSettings)
        Me.SCCMCacheLabel.Name = "SCCMCacheLabel"
        Me.SCCMCacheLabel.AutoSize = True
        Me.SCCMCacheLabel.Text = " "
        Me.FlowSCCM.Controls.Add(Me.SCCMCacheLabel)
        Me.openSCCMCache.Name = "openSCCMCache"
        Me.openSCCMCache.AutoSize = True
        Me.openSCCMCache.Text = "Open cache folder"
        Me.FlowSCCM.Controls.Add(Me.openSCCMCache)
        Me.FlowSCCM.SetFlowBreak(Me.openSCCMCache, True)
        Me.CacheChangeSize.Name = "CacheChangeSize"
        Me.CacheChangeSize.Width = 100
        Me.FlowSCCM.Controls.Add(Me.CacheChangeSize)
        Me.ChangeCacheSizeButton.Name = "ChangeCacheSizeButton"
        Me.ChangeCacheSizeButton.AutoSize = True
        Me.ChangeCacheSizeButton.Text = "Change cache size (MB)"
        Me.FlowSCCM.Controls.Add(Me.ChangeCacheSizeButton)
        Me.CacheDirectoryChange.Name = "CacheDirectoryChange"
        Me.CacheDirectoryChange.Width = 200
        Me.FlowSCCM.Controls.Add(Me.CacheDirectoryChange)
        Me.ChangeCacheDirectory.Name = "ChangeCacheDirectory"
        Me.ChangeCacheDirectory.AutoSize = True
        Me.ChangeCacheDirectory.Text = "Change cache folder"
        Me.FlowSCCM.Controls.Add(Me.ChangeCacheDirectory)
        Me.FlowSCCM.SetFlowBreak(Me.ChangeCacheDirectory, True)
        Me.TabControl2.Name = "TabControl2"
        Me.FlowSCCM.Controls.Add(Me.TabControl2)
        Me.TabPageSCCM.Name = "TabPageSCCM"
        Me.TabPageSCCM.Text = "SCCM"
        Me.TabPageSCCM.Controls.Add(Me.FlowSCCM)
        Me.TabControl1.TabPages.Add(Me.TabPageSCCM)
        Me.FlowSCCMActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowSCCMActions.AutoScroll = True
        Me.FlowSCCMActions.Name = "FlowSCCMActions"
        Me.Label56.Name = "Label56"
        Me.Label56.AutoSize = True
        Me.Label56.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label56)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label56, True)
        Me.Button162.Name = "Button162"
        Me.Button162.AutoSize = True
        Me.Button162.Text = "Hardware Inventory Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button162)
        Me.Label1162.Name = "Label1162"
        Me.Label1162.AutoSize = True
        Me.Label1162.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1162)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1162, True)
        Me.Button163.Name = "Button163"
        Me.Button163.AutoSize = True
        Me.Button163.Text = "Software Inventory Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button163)
        Me.Label1163.Name = "Label1163"
        Me.Label1163.AutoSize = True
        Me.Label1163.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1163)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1163, True)
        Me.Button164.Name = "Button164"
        Me.Button164.AutoSize = True
        Me.Button164.Text = "Discovery Data Collection Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button164)
        Me.Label1164.Name = "Label1164"
        Me.Label1164.AutoSize = True
        Me.Label1164.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1164)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1164, True)
        Me.Button165.Name = "Button165"
        Me.Button165.AutoSize = True
        Me.Button165.Text = "Machine Policy Retrieval & Evaluation Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button165)
        Me.Label1165.Name = "Label1165"
        Me.Label1165.AutoSize = True
        Me.Label1165.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1165)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1165, True)
        Me.Button167.Name = "Button167"
        Me.Button167.AutoSize = True
        Me.Button167.Text = "Software Updates Deployment Evaluation Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button167)
        Me.Label1167.Name = "Label1167"
        Me.Label1167.AutoSize = True
        Me.Label1167.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1167)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1167, True)
        Me.Button168.Name = "Button168"
        Me.Button168.AutoSize = True
        Me.Button168.Text = "Software Updates Scan Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button168)
        Me.Label1168.Name = "Label1168"
        Me.Label1168.AutoSize = True
        Me.Label1168.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1168)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1168, True)
        Me.Button169.Name = "Button169"
        Me.Button169.AutoSize = True
        Me.Button169.Text = "File Collection Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button169)
        Me.Label1169.Name = "Label1169"
        Me.Label1169.AutoSize = True
        Me.Label1169.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1169)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1169, True)
        Me.Button170.Name = "Button170"
        Me.Button170.AutoSize = True
        Me.Button170.Text = "Windows Installer Source List Update Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button170)
        Me.Label1170.Name = "Label1170"
        Me.Label1170.AutoSize = True
        Me.Label1170.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1170)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1170, True)
        Me.Button171.Name = "Button171"
        Me.Button171.AutoSize = True
        Me.Button171.Text = "Software Metering Usage Report Cycle"
        Me.FlowSCCMActions.Controls.Add(Me.Button171)
        Me.Label1171.Name = "Label1171"
        Me.Label1171.AutoSize = True
        Me.Label1171.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1171)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1171, True)
        Me.Button172.Name = "Button172"
        Me.Button172.AutoSize = True
        Me.Button172.Text = "Branch Distribution Point Maintenance Task"
        Me.FlowSCCMActions.Controls.Add(Me.Button172)
        Me.Label1172.Name = "Label1172"
        Me.Label1172.AutoSize = True
        Me.Label1172.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1172)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1172, True)
        Me.SCCMCertMaintTask.Name = "SCCMCertMaintTask"
        Me.SCCMCertMaintTask.AutoSize = True
        Me.SCCMCertMaintTask.Text = "Certificate Maintenance"
        Me.FlowSCCMActions.Controls.Add(Me.SCCMCertMaintTask)
        Me.Label1174.Name = "Label1174"
        Me.Label1174.AutoSize = True
        Me.Label1174.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1174)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1174, True)
        Me.Button173.Name = "Button173"
        Me.Button173.AutoSize = True
        Me.Button173.Text = "Repair SCCM client"
        Me.FlowSCCMActions.Controls.Add(Me.Button173)
        Me.Label1173.Name = "Label1173"
        Me.Label1173.AutoSize = True
        Me.Label1173.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1173)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1173, True)
        Me.SCCMREPAIRWMI.Name = "SCCMREPAIRWMI"
        Me.SCCMREPAIRWMI.AutoSize = True
        Me.SCCMREPAIRWMI.Text = "Repair WMI"
        Me.FlowSCCMActions.Controls.Add(Me.SCCMREPAIRWMI)
        Me.Label1175.Name = "Label1175"
        Me.Label1175.AutoSize = True
        Me.Label1175.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label1175)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label1175, True)
        Me.Button9162.Name = "Button9162"
        Me.Button9162.AutoSize = True
        Me.Button9162.Text = "Last hardware inventory"
        Me.FlowSCCMActions.Controls.Add(Me.Button9162)
        Me.Label9162.Name = "Label9162"
        Me.Label9162.AutoSize = True
        Me.Label9162.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label9162)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label9162, True)
        Me.Button9163.Name = "Button9163"
        Me.Button9163.AutoSize = True
        Me.Button9163.Text = "Last software inventory"
        Me.FlowSCCMActions.Controls.Add(Me.Button9163)
        Me.Label9163.Name = "Label9163"
        Me.Label9163.AutoSize = True
        Me.Label9163.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label9163)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label9163, True)
        Me.Button9164.Name = "Button9164"
        Me.Button9164.AutoSize = True
        Me.Button9164.Text = "Last discovery"
        Me.FlowSCCMActions.Controls.Add(Me.Button9164)
        Me.Label9164.Name = "Label9164"
        Me.Label9164.AutoSize = True
        Me.Label9164.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label9164)
        Me.FlowSCCMActions.SetFlowBreak(Me.Label9164, True)
        Me.Label223.Name = "Label223"
        Me.Label223.AutoSize = True
        Me.Label223.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label223)
        Me.Label225.Name = "Label225"
        Me.Label225.AutoSize = True
        Me.Label225.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label225)
        Me.Label227.Name = "Label227"
        Me.Label227.AutoSize = True
        Me.Label227.Text = " "
        Me.FlowSCCMActions.Controls.Add(Me.Label227)
        Me.TabPageSCCMActions.Name = "TabPageSCCMActions"
        Me.TabPageSCCMActions.Text = "SCCM actions"
        Me.TabPageSCCMActions.Controls.Add(Me.FlowSCCMActions)
        Me.TabControl1.TabPages.Add(Me.TabPageSCCMActions)
        Me.FlowProcesses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowProcesses.AutoScroll = True
        Me.FlowProcesses.Name = "FlowProcesses"
        Me.Label59.Name = "Label59"
        Me.Label59.AutoSize = True
        Me.Label59.Text = " "
        Me.FlowProcesses.Controls.Add(Me.Label59)
        Me.FlowProcesses.SetFlowBreak(Me.Label59, True)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.AutoSize = True
        Me.cmdRefresh.Text = "Processes"
        Me.FlowProcesses.Controls.Add(Me.cmdRefresh)
        Me.endprocessbutton.Name = "endprocessbutton"
        Me.endprocessbutton.AutoSize = True
        Me.endprocessbutton.Text = "End process"
        Me.FlowProcesses.Controls.Add(Me.endprocessbutton)
        Me.Exporttaskmanager.Name = "Exporttaskmanager"
        Me.Exporttaskmanager.AutoSize = True
        Me.Exporttaskmanager.Text = "Export"
        Me.FlowProcesses.Controls.Add(Me.Exporttaskmanager)
        Me.ProcessorUsage.Name = "ProcessorUsage"
        Me.ProcessorUsage.AutoSize = True
        Me.ProcessorUsage.Text = "Processor usage"
        Me.FlowProcesses.Controls.Add(Me.ProcessorUsage)
        Me.FlowProcesses.SetFlowBreak(Me.ProcessorUsage, True)
        Me.lvwProcesses.Name = "lvwProcesses"
        Me.lvwProcesses.Size = New System.Drawing.Size(1180, 240)
        Me.lvwProcesses.View = System.Windows.Forms.View.Details
        Me.lvwProcesses.FullRowSelect = True
        Me.lvwProcesses.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lvwProcessesColumn0, Me.lvwProcessesColumn1, Me.lvwProcessesColumn2, Me.lvwProcessesColumn3})
        Me.FlowProcesses.Controls.Add(Me.lvwProcesses)
        Me.FlowProcesses.SetFlowBreak(Me.lvwProcesses, True)
        Me.ListViewProcessorUsage.Name = "ListViewProcessorUsage"
        Me.ListViewProcessorUsage.Size = New System.Drawing.Size(1180, 240)
        Me.ListViewProcessorUsage.View = System.Windows.Forms.View.Details
        Me.ListViewProcessorUsage.FullRowSelect = True
        Me.ListViewProcessorUsage.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ListViewProcessorUsageColumn0, Me.ListViewProcessorUsageColumn1, Me.ListViewProcessorUsageColumn2})
        Me.FlowProcesses.Controls.Add(Me.ListViewProcessorUsage)
        Me.TabPageProcesses.Name = "TabPageProcesses"
        Me.TabPageProcesses.Text = "Processes"
        Me.TabPageProcesses.Controls.Add(Me.FlowProcesses)
        Me.TabControl1.TabPages.Add(Me.TabPageProcesses)
        Me.FlowUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowUsers.AutoScroll = True
        Me.FlowUsers.Name = "FlowUsers"
        Me.Label62.Name = "Label62"
        Me.Label62.AutoSize = True
        Me.Label62.Text = " "
        Me.FlowUsers.Controls.Add(Me.Label62)
        Me.FlowUsers.SetFlowBreak(Me.Label62, True)
        Me.Groups.Name = "Groups"
        Me.Groups.AutoSize = True
        Me.Groups.Text = "Local groups"
        Me.FlowUsers.Controls.Add(Me.Groups)
        Me.Button5.Name = "Button5"
        Me.Button5.AutoSize = True
        Me.Button5.Text = "Group members"
        Me.FlowUsers.Controls.Add(Me.Button5)
        Me.userlistbutton.Name = "userlistbutton"
        Me.userlistbutton.AutoSize = True
        Me.userlistbutton.Text = "Local users"
        Me.FlowUsers.Controls.Add(Me.userlistbutton)
        Me.FlowUsers.SetFlowBreak(Me.userlistbutton, True)
        Me.groupview1.Name = "groupview1"
        Me.groupview1.Size = New System.Drawing.Size(300, 200)
        Me.FlowUsers.Controls.Add(Me.groupview1)
        Me.userview1.Name = "userview1"
        Me.userview1.Size = New System.Drawing.Size(300, 200)
        Me.FlowUsers.Controls.Add(Me.userview1)
        Me.Userlist.Name = "Userlist"
        Me.Userlist.Size = New System.Drawing.Size(300, 200)
        Me.FlowUsers.Controls.Add(Me.Userlist)
        Me.FlowUsers.SetFlowBreak(Me.Userlist, True)
        Me.CaptionGroupsValue1.Name = "CaptionGroupsValue1"
        Me.CaptionGroupsValue1.AutoSize = True
        Me.CaptionGroupsValue1.Text = "User:"
        Me.FlowUsers.Controls.Add(Me.CaptionGroupsValue1)
        Me.GROUPSVALUE1.Name = "GROUPSVALUE1"
        Me.GROUPSVALUE1.Width = 200
        Me.FlowUsers.Controls.Add(Me.GROUPSVALUE1)
        Me.CaptionGroupsValue2.Name = "CaptionGroupsValue2"
        Me.CaptionGroupsValue2.AutoSize = True
        Me.CaptionGroupsValue2.Text = "Group:"
        Me.FlowUsers.Controls.Add(Me.CaptionGroupsValue2)
        Me.GROUPSVALUE2.Name = "GROUPSVALUE2"
        Me.GROUPSVALUE2.Width = 200
        Me.FlowUsers.Controls.Add(Me.GROUPSVALUE2)
        Me.FlowUsers.SetFlowBreak(Me.GROUPSVALUE2, True)
        Me.addlocaluser.Name = "addlocaluser"
        Me.addlocaluser.AutoSize = True
        Me.addlocaluser.Text = "Create local user"
        Me.FlowUsers.Controls.Add(Me.addlocaluser)
        Me.removeuser.Name = "removeuser"
        Me.removeuser.AutoSize = True
        Me.removeuser.Text = "Delete local user"
        Me.FlowUsers.Controls.Add(Me.removeuser)
        Me.adduser.Name = "adduser"
        Me.adduser.AutoSize = True
        Me.adduser.Text = "Add local user to group"
        Me.FlowUsers.Controls.Add(Me.adduser)
        Me.removelocaluser.Name = "removelocaluser"
        Me.removelocaluser.AutoSize = True
        Me.removelocaluser.Text = "Remove local user from group"
        Me.FlowUsers.Controls.Add(Me.removelocaluser)
        Me.FlowUsers.SetFlowBreak(Me.removelocaluser, True)
        Me.adddomaintolocal.Name = "adddomaintolocal"
        Me.adddomaintolocal.AutoSize = True
        Me.adddomaintolocal.Text = "Add domain account to group"
        Me.FlowUsers.Controls.Add(Me.adddomaintolocal)
        Me.removedomainfromlocal.Name = "removedomainfromlocal"
        Me.removedomainfromlocal.AutoSize = True
        Me.removedomainfromlocal.Text = "Remove domain account from group"
        Me.FlowUsers.Controls.Add(Me.removedomainfromlocal)
        Me.FlowUsers.SetFlowBreak(Me.removedomainfromlocal, True)
        Me.Addlocalgroup.Name = "Addlocalgroup"
        Me.Addlocalgroup.AutoSize = True
        Me.Addlocalgroup.Text = "Create local group"
        Me.FlowUsers.Controls.Add(Me.Addlocalgroup)
        Me.removelocalgroup.Name = "removelocalgroup"
        Me.removelocalgroup.AutoSize = True
        Me.removelocalgroup.Text = "Delete local group"
        Me.FlowUsers.Controls.Add(Me.removelocalgroup)
        Me.TabPageUsers.Name = "TabPageUsers"
        Me.TabPageUsers.Text = "Users and groups"
        Me.TabPageUsers.Controls.Add(Me.FlowUsers)
        Me.TabControl1.TabPages.Add(Me.TabPageUsers)
        Me.FlowDisks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowDisks.AutoScroll = True
        Me.FlowDisks.Name = "FlowDisks"
        Me.Label11.Name = "Label11"
        Me.Label11.AutoSize = True
        Me.Label11.Text = " "
        Me.FlowDisks.Controls.Add(Me.Label11)
        Me.FlowDisks.SetFlowBreak(Me.Label11, True)
        Me.DISK_DETAILS.Name = "DISK_DETAILS"
        Me.DISK_DETAILS.AutoSize = True
        Me.DISK_DETAILS.Text = "Disks"
        Me.FlowDisks.Controls.Add(Me.DISK_DETAILS)
        Me.ExportDISK_DETAILS.Name = "ExportDISK_DETAILS"
        Me.ExportDISK_DETAILS.AutoSize = True
        Me.ExportDISK_DETAILS.Text = "Export"
        Me.FlowDisks.Controls.Add(Me.ExportDISK_DETAILS)
        Me.Button13.Name = "Button13"
        Me.Button13.AutoSize = True
        Me.Button13.Text = "Page files C: + D:"
        Me.FlowDisks.Controls.Add(Me.Button13)
        Me.Button14.Name = "Button14"
        Me.Button14.AutoSize = True
        Me.Button14.Text = "Page files C: + E:"
        Me.FlowDisks.Controls.Add(Me.Button14)
        Me.FlowDisks.SetFlowBreak(Me.Button14, True)
        Me.TotalPhysicalMemoryDetails.Name = "TotalPhysicalMemoryDetails"
        Me.TotalPhysicalMemoryDetails.AutoSize = True
        Me.TotalPhysicalMemoryDetails.Text = "Total Physical Memory : "
        Me.FlowDisks.Controls.Add(Me.TotalPhysicalMemoryDetails)
        Me.FlowDisks.SetFlowBreak(Me.TotalPhysicalMemoryDetails, True)
        Me.PagefileDetails.Name = "PagefileDetails"
        Me.PagefileDetails.AutoSize = True
        Me.PagefileDetails.Text = "Page File Details : "
        Me.FlowDisks.Controls.Add(Me.PagefileDetails)
        Me.FlowDisks.SetFlowBreak(Me.PagefileDetails, True)
        Me.DataGridViewDisk2.Name = "DataGridViewDisk2"
        Me.DataGridViewDisk2.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewDisk2.AllowUserToAddRows = False
        Me.DataGridViewDisk2.ReadOnly = True
        Me.DataGridViewDisk2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewDisk2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColDisk2_0, Me.Model, Me.SerialNumber, Me.ColDisk2_3, Me.ColDisk2_4})
        Me.FlowDisks.Controls.Add(Me.DataGridViewDisk2)
        Me.FlowDisks.SetFlowBreak(Me.DataGridViewDisk2, True)
        Me.DataGridViewDisk.Name = "DataGridViewDisk"
        Me.DataGridViewDisk.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewDisk.AllowUserToAddRows = False
        Me.DataGridViewDisk.ReadOnly = True
        Me.DataGridViewDisk.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewDisk.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Drive, Me.ColDisk_1, Me.ColDisk_2, Me.FreeSpace, Me.ColDisk_4, Me.ColDisk_5, Me.ColDisk_6})
        Me.FlowDisks.Controls.Add(Me.DataGridViewDisk)
        Me.TabPageDisks.Name = "TabPageDisks"
        Me.TabPageDisks.Text = "Disks"
        Me.TabPageDisks.Controls.Add(Me.FlowDisks)
        Me.TabControl1.TabPages.Add(Me.TabPageDisks)
        Me.FlowUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowUser.AutoScroll = True
        Me.FlowUser.Name = "FlowUser"
        Me.Label13.Name = "Label13"
        Me.Label13.AutoSize = True
        Me.Label13.Text = " "
        Me.FlowUser.Controls.Add(Me.Label13)
        Me.FlowUser.SetFlowBreak(Me.Label13, True)
        Me.GetPrinters.Name = "GetPrinters"
        Me.GetPrinters.AutoSize = True
        Me.GetPrinters.Text = "Printers, drives, ODBC"
        Me.FlowUser.Controls.Add(Me.GetPrinters)
        Me.ExportUserDetails.Name = "ExportUserDetails"
        Me.ExportUserDetails.AutoSize = True
        Me.ExportUserDetails.Text = "Export"
        Me.FlowUser.Controls.Add(Me.ExportUserDetails)
        Me.RDTReadWriteRegistry.Name = "RDTReadWriteRegistry"
        Me.RDTReadWriteRegistry.AutoSize = True
        Me.RDTReadWriteRegistry.Text = "Registry editor"
        Me.FlowUser.Controls.Add(Me.RDTReadWriteRegistry)
        Me.FlowUser.SetFlowBreak(Me.RDTReadWriteRegistry, True)
        Me.DefaultPrinter.Name = "DefaultPrinter"
        Me.DefaultPrinter.AutoSize = True
        Me.DefaultPrinter.Text = "....."
        Me.FlowUser.Controls.Add(Me.DefaultPrinter)
        Me.tnsadmin.Name = "tnsadmin"
        Me.tnsadmin.AutoSize = True
        Me.tnsadmin.Text = "....."
        Me.FlowUser.Controls.Add(Me.tnsadmin)
        Me.KeyboardLayout.Name = "KeyboardLayout"
        Me.KeyboardLayout.AutoSize = True
        Me.KeyboardLayout.Text = "....."
        Me.FlowUser.Controls.Add(Me.KeyboardLayout)
        Me.FlowUser.SetFlowBreak(Me.KeyboardLayout, True)
        Me.DataGridViewPrinters.Name = "DataGridViewPrinters"
        Me.DataGridViewPrinters.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewPrinters.AllowUserToAddRows = False
        Me.DataGridViewPrinters.ReadOnly = True
        Me.DataGridViewPrinters.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewPrinters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPrinters_0, Me.ColPrinters_1, Me.ColPrinters_2})
        Me.FlowUser.Controls.Add(Me.DataGridViewPrinters)
        Me.FlowUser.SetFlowBreak(Me.DataGridViewPrinters, True)
        Me.DataGridViewNetwork.Name = "DataGridViewNetwork"
        Me.DataGridViewNetwork.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewNetwork.AllowUserToAddRows = False
        Me.DataGridViewNetwork.ReadOnly = True
        Me.DataGridViewNetwork.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewNetwork.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColNetwork_0, Me.ColNetwork_1, Me.ColNetwork_2})
        Me.FlowUser.Controls.Add(Me.DataGridViewNetwork)
        Me.FlowUser.SetFlowBreak(Me.DataGridViewNetwork, True)
        Me.DataGridViewODBC.Name = "DataGridViewODBC"
        Me.DataGridViewODBC.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewODBC.AllowUserToAddRows = False
        Me.DataGridViewODBC.ReadOnly = True
        Me.DataGridViewODBC.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewODBC.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColODBC_0, Me.ColODBC_1, Me.ColODBC_2})
        Me.FlowUser.Controls.Add(Me.DataGridViewODBC)
        Me.TabPageUser.Name = "TabPageUser"
        Me.TabPageUser.Text = "User"
        Me.TabPageUser.Controls.Add(Me.FlowUser)
        Me.TabControl1.TabPages.Add(Me.TabPageUser)
        Me.FlowAppV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowAppV.AutoScroll = True
        Me.FlowAppV.Name = "FlowAppV"
        Me.Label17.Name = "Label17"
        Me.Label17.AutoSize = True
        Me.Label17.Text = " "
        Me.FlowAppV.Controls.Add(Me.Label17)
        Me.FlowAppV.SetFlowBreak(Me.Label17, True)
        Me.DetectAPPV.Name = "DetectAPPV"
        Me.DetectAPPV.AutoSize = True
        Me.DetectAPPV.Text = "Detect App-V"
        Me.FlowAppV.Controls.Add(Me.DetectAPPV)
        Me.OpenAPPVlog.Name = "OpenAPPVlog"
        Me.OpenAPPVlog.AutoSize = True
        Me.OpenAPPVlog.Text = "Open App-V log"
        Me.FlowAppV.Controls.Add(Me.OpenAPPVlog)
        Me.Button66.Name = "Button66"
        Me.Button66.AutoSize = True
        Me.Button66.Text = "File associations"
        Me.FlowAppV.Controls.Add(Me.Button66)
        Me.Button3.Name = "Button3"
        Me.Button3.AutoSize = True
        Me.Button3.Text = "File types"
        Me.FlowAppV.Controls.Add(Me.Button3)
        Me.ExportFileTypes.Name = "ExportFileTypes"
        Me.ExportFileTypes.AutoSize = True
        Me.ExportFileTypes.Text = "Export"
        Me.FlowAppV.Controls.Add(Me.ExportFileTypes)
        Me.FlowAppV.SetFlowBreak(Me.ExportFileTypes, True)
        Me.FileTypes.Name = "FileTypes"
        Me.FileTypes.Size = New System.Drawing.Size(300, 200)
        Me.FlowAppV.Controls.Add(Me.FileTypes)
        Me.TabPageAppV.Name = "TabPageAppV"
        Me.TabPageAppV.Text = "App-V"
        Me.TabPageAppV.Controls.Add(Me.FlowAppV)
        Me.TabControl1.TabPages.Add(Me.TabPageAppV)
        Me.Flow1E.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Flow1E.AutoScroll = True
        Me.Flow1E.Name = "Flow1E"
        Me.Label28.Name = "Label28"
        Me.Label28.AutoSize = True
        Me.Label28.Text = " "
        Me.Flow1E.Controls.Add(Me.Label28)
        Me.Flow1E.SetFlowBreak(Me.Label28, True)
        Me.Gather1EResults.Name = "Gather1EResults"
        Me.Gather1EResults.AutoSize = True
        Me.Gather1EResults.Text = "Gather 1E results"
        Me.Flow1E.Controls.Add(Me.Gather1EResults)
        Me.OpenNomad.Name = "OpenNomad"
        Me.OpenNomad.AutoSize = True
        Me.OpenNomad.Text = "Nomad folder"
        Me.Flow1E.Controls.Add(Me.OpenNomad)
        Me.OpenNomadLogFile.Name = "OpenNomadLogFile"
        Me.OpenNomadLogFile.AutoSize = True
        Me.OpenNomadLogFile.Text = "Nomad log"
        Me.Flow1E.Controls.Add(Me.OpenNomadLogFile)
        Me.PXEFolderOpen.Name = "PXEFolderOpen"
        Me.PXEFolderOpen.AutoSize = True
        Me.PXEFolderOpen.Text = "PXE Lite folder"
        Me.Flow1E.Controls.Add(Me.PXEFolderOpen)
        Me.PXElogOpen.Name = "PXElogOpen"
        Me.PXElogOpen.AutoSize = True
        Me.PXElogOpen.Text = "PXE Lite log"
        Me.Flow1E.Controls.Add(Me.PXElogOpen)
        Me.OpenTftrootImages.Name = "OpenTftrootImages"
        Me.OpenTftrootImages.AutoSize = True
        Me.OpenTftrootImages.Text = "TftpRoot images"
        Me.Flow1E.Controls.Add(Me.OpenTftrootImages)
        Me.Flow1E.SetFlowBreak(Me.OpenTftrootImages, True)
        Me.IPAddressValue.Name = "IPAddressValue"
        Me.IPAddressValue.AutoSize = True
        Me.IPAddressValue.Text = " "
        Me.Flow1E.Controls.Add(Me.IPAddressValue)
        Me.Flow1E.SetFlowBreak(Me.IPAddressValue, True)
        Me.IPsubnetValue.Name = "IPsubnetValue"
        Me.IPsubnetValue.AutoSize = True
        Me.IPsubnetValue.Text = " "
        Me.Flow1E.Controls.Add(Me.IPsubnetValue)
        Me.Flow1E.SetFlowBreak(Me.IPsubnetValue, True)
        Me.NomadProductVersionValue.Name = "NomadProductVersionValue"
        Me.NomadProductVersionValue.AutoSize = True
        Me.NomadProductVersionValue.Text = " "
        Me.Flow1E.Controls.Add(Me.NomadProductVersionValue)
        Me.Flow1E.SetFlowBreak(Me.NomadProductVersionValue, True)
        Me.NomadServiceValue.Name = "NomadServiceValue"
        Me.NomadServiceValue.AutoSize = True
        Me.NomadServiceValue.Text = " "
        Me.Flow1E.Controls.Add(Me.NomadServiceValue)
        Me.Flow1E.SetFlowBreak(Me.NomadServiceValue, True)
        Me.NomadFolderSizeValue.Name = "NomadFolderSizeValue"
        Me.NomadFolderSizeValue.AutoSize = True
        Me.NomadFolderSizeValue.Text = " "
        Me.Flow1E.Controls.Add(Me.NomadFolderSizeValue)
        Me.Flow1E.SetFlowBreak(Me.NomadFolderSizeValue, True)
        Me.PXEProductVersionValue.Name = "PXEProductVersionValue"
        Me.PXEProductVersionValue.AutoSize = True
        Me.PXEProductVersionValue.Text = " "
        Me.Flow1E.Controls.Add(Me.PXEProductVersionValue)
        Me.Flow1E.SetFlowBreak(Me.PXEProductVersionValue, True)
        Me.PXEServiceValue.Name = "PXEServiceValue"
        Me.PXEServiceValue.AutoSize = True
        Me.PXEServiceValue.Text = " "
        Me.Flow1E.Controls.Add(Me.PXEServiceValue)
        Me.TabPage1E.Name = "TabPage1E"
        Me.TabPage1E.Text = "1E"
        Me.TabPage1E.Controls.Add(Me.Flow1E)
        Me.TabControl1.TabPages.Add(Me.TabPage1E)
        Me.FlowAssistance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowAssistance.AutoScroll = True
        Me.FlowAssistance.Name = "FlowAssistance"
        Me.Label29.Name = "Label29"
        Me.Label29.AutoSize = True
        Me.Label29.Text = " "
        Me.FlowAssistance.Controls.Add(Me.Label29)
        Me.FlowAssistance.SetFlowBreak(Me.Label29, True)
        Me.InstallVNC.Name = "InstallVNC"
        Me.InstallVNC.AutoSize = True
        Me.InstallVNC.Text = "Install"
        Me.FlowAssistance.Controls.Add(Me.InstallVNC)
        Me.ConnectVNC.Name = "ConnectVNC"
        Me.ConnectVNC.AutoSize = True
        Me.ConnectVNC.Text = "Connect"
        Me.FlowAssistance.Controls.Add(Me.ConnectVNC)
        Me.CloseVNC.Name = "CloseVNC"
        Me.CloseVNC.AutoSize = True
        Me.CloseVNC.Text = "Remove"
        Me.FlowAssistance.Controls.Add(Me.CloseVNC)
        Me.TabPageAssistance.Name = "TabPageAssistance"
        Me.TabPageAssistance.Text = "Remote assistance"
        Me.TabPageAssistance.Controls.Add(Me.FlowAssistance)
        Me.TabControl1.TabPages.Add(Me.TabPageAssistance)
        Me.FlowHelpdesk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowHelpdesk.AutoScroll = True
        Me.FlowHelpdesk.Name = "FlowHelpdesk"
        Me.Label191.Name = "Label191"
        Me.Label191.AutoSize = True
        Me.Label191.Text = " "
        Me.FlowHelpdesk.Controls.Add(Me.Label191)
        Me.FlowHelpdesk.SetFlowBreak(Me.Label191, True)
        Me.CaptionTicket.Name = "CaptionTicket"
        Me.CaptionTicket.AutoSize = True
        Me.CaptionTicket.Text = "Ticket:"
        Me.FlowHelpdesk.Controls.Add(Me.CaptionTicket)
        Me.SaveEMAnumberCombo.Name = "SaveEMAnumberCombo"
        Me.SaveEMAnumberCombo.Width = 200
        Me.FlowHelpdesk.Controls.Add(Me.SaveEMAnumberCombo)
        Me.SaveEMAnumber.Name = "SaveEMAnumber"
        Me.SaveEMAnumber.AutoSize = True
        Me.SaveEMAnumber.Text = "Save ticket"
        Me.FlowHelpdesk.Controls.Add(Me.SaveEMAnumber)
        Me.RetrieveEMAnumber.Name = "RetrieveEMAnumber"
        Me.RetrieveEMAnumber.AutoSize = True
        Me.RetrieveEMAnumber.Text = "Load ticket"
        Me.FlowHelpdesk.Controls.Add(Me.RetrieveEMAnumber)
        Me.FlowHelpdesk.SetFlowBreak(Me.RetrieveEMAnumber, True)
        Me.CaptionPCnumber.Name = "CaptionPCnumber"
        Me.CaptionPCnumber.AutoSize = True
        Me.CaptionPCnumber.Text = "PC number:"
        Me.FlowHelpdesk.Controls.Add(Me.CaptionPCnumber)
        Me.PCnumber.Name = "PCnumber"
        Me.PCnumber.Width = 200
        Me.FlowHelpdesk.Controls.Add(Me.PCnumber)
        Me.FlowHelpdesk.SetFlowBreak(Me.PCnumber, True)
        Me.SaveEMAdetails.Name = "SaveEMAdetails"
        Me.SaveEMAdetails.Width = 300
        Me.FlowHelpdesk.Controls.Add(Me.SaveEMAdetails)
        Me.TabPageHelpdesk.Name = "TabPageHelpdesk"
        Me.TabPageHelpdesk.Text = "Helpdesk"
        Me.TabPageHelpdesk.Controls.Add(Me.FlowHelpdesk)
        Me.TabControl1.TabPages.Add(Me.TabPageHelpdesk)
        Me.FlowPackages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowPackages.AutoScroll = True
        Me.FlowPackages.Name = "FlowPackages"
        Me.CaptionShare.Name = "CaptionShare"
        Me.CaptionShare.AutoSize = True
        Me.CaptionShare.Text = "Package share:"
        Me.FlowPackages.Controls.Add(Me.CaptionShare)
        Me.TorvevelSDDirectory.Name = "TorvevelSDDirectory"
        Me.TorvevelSDDirectory.Width = 400
        Me.FlowPackages.Controls.Add(Me.TorvevelSDDirectory)
        Me.torvevellistpackages.Name = "torvevellistpackages"
        Me.torvevellistpackages.AutoSize = True
        Me.torvevellistpackages.Text = "List packages"
        Me.FlowPackages.Controls.Add(Me.torvevellistpackages)
        Me.FlowPackages.SetFlowBreak(Me.torvevellistpackages, True)
        Me.TorvevelSD.Name = "TorvevelSD"
        Me.TorvevelSD.Size = New System.Drawing.Size(300, 200)
        Me.FlowPackages.Controls.Add(Me.TorvevelSD)
        Me.FlowPackages.SetFlowBreak(Me.TorvevelSD, True)
        Me.CaptionPackage.Name = "CaptionPackage"
        Me.CaptionPackage.AutoSize = True
        Me.CaptionPackage.Text = "Package:"
        Me.FlowPackages.Controls.Add(Me.CaptionPackage)
        Me.TorvevelSDBOX.Name = "TorvevelSDBOX"
        Me.TorvevelSDBOX.Width = 300
        Me.FlowPackages.Controls.Add(Me.TorvevelSDBOX)
        Me.CaptionDriveLetter.Name = "CaptionDriveLetter"
        Me.CaptionDriveLetter.AutoSize = True
        Me.CaptionDriveLetter.Text = "Drive letter:"
        Me.FlowPackages.Controls.Add(Me.CaptionDriveLetter)
        Me.Inst_RemDriveLetter.Name = "Inst_RemDriveLetter"
        Me.Inst_RemDriveLetter.Width = 60
        Me.FlowPackages.Controls.Add(Me.Inst_RemDriveLetter)
        Me.FlowPackages.SetFlowBreak(Me.Inst_RemDriveLetter, True)
        Me.REMCOMPackageText.Name = "REMCOMPackageText"
        Me.REMCOMPackageText.Width = 400
        Me.FlowPackages.Controls.Add(Me.REMCOMPackageText)
        Me.REMCOMPackageFromDOMAIN.Name = "REMCOMPackageFromDOMAIN"
        Me.REMCOMPackageFromDOMAIN.AutoSize = True
        Me.REMCOMPackageFromDOMAIN.Text = "Run with RemCom"
        Me.FlowPackages.Controls.Add(Me.REMCOMPackageFromDOMAIN)
        Me.FlowPackages.SetFlowBreak(Me.REMCOMPackageFromDOMAIN, True)
        Me.PAEXECPackageText.Name = "PAEXECPackageText"
        Me.PAEXECPackageText.Width = 400
        Me.FlowPackages.Controls.Add(Me.PAEXECPackageText)
        Me.PAEXECPackageFromLocal.Name = "PAEXECPackageFromLocal"
        Me.PAEXECPackageFromLocal.AutoSize = True
        Me.PAEXECPackageFromLocal.Text = "Copy and run with PAExec"
        Me.FlowPackages.Controls.Add(Me.PAEXECPackageFromLocal)
        Me.FlowPackages.SetFlowBreak(Me.PAEXECPackageFromLocal, True)
        Me.Anycommand.Name = "Anycommand"
        Me.Anycommand.Width = 400
        Me.FlowPackages.Controls.Add(Me.Anycommand)
        Me.RunAnyCommand.Name = "RunAnyCommand"
        Me.RunAnyCommand.AutoSize = True
        Me.RunAnyCommand.Text = "Copy and run command"
        Me.FlowPackages.Controls.Add(Me.RunAnyCommand)
        Me.FlowPackages.SetFlowBreak(Me.RunAnyCommand, True)
        Me.GreenlnkSD.Name = "GreenlnkSD"
        Me.GreenlnkSD.Size = New System.Drawing.Size(300, 200)
        Me.FlowPackages.Controls.Add(Me.GreenlnkSD)
        Me.GreenlnkSDBOX.Name = "GreenlnkSDBOX"
        Me.GreenlnkSDBOX.Width = 300
        Me.FlowPackages.Controls.Add(Me.GreenlnkSDBOX)
        Me.TabPagePackages.Name = "TabPagePackages"
        Me.TabPagePackages.Text = "Packages"
        Me.TabPagePackages.Controls.Add(Me.FlowPackages)
        Me.TabControl1.TabPages.Add(Me.TabPagePackages)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.Size = New System.Drawing.Size(1200, 330)
        Me.DataGridView9.Name = "DataGridView9"
        Me.DataGridView9.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView9.AllowUserToAddRows = False
        Me.DataGridView9.ReadOnly = True
        Me.DataGridView9.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView9.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col9_0, Me.Col9_1, Me.Col9_2, Me.Status, Me.Col9_4, Me.Col9_5})
        Me.DataGridView9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPageHistory.Name = "TabPageHistory"
        Me.TabPageHistory.Text = "Execution history"
        Me.TabPageHistory.Controls.Add(Me.DataGridView9)
        Me.TabControl2.TabPages.Add(Me.TabPageHistory)
        Me.DataGridView8.Name = "DataGridView8"
        Me.DataGridView8.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView8.AllowUserToAddRows = False
        Me.DataGridView8.ReadOnly = True
        Me.DataGridView8.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView8.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AdvID, Me.Col8_1, Me.Col8_2, Me.Col8_3, Me.Col8_4, Me.Col8_5, Me.Col8_6})
        Me.DataGridView8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPageMachineAdverts.Name = "TabPageMachineAdverts"
        Me.TabPageMachineAdverts.Text = "Machine adverts"
        Me.TabPageMachineAdverts.Controls.Add(Me.DataGridView8)
        Me.TabControl2.TabPages.Add(Me.TabPageMachineAdverts)
        Me.DataGridView25.Name = "DataGridView25"
        Me.DataGridView25.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView25.AllowUserToAddRows = False
        Me.DataGridView25.ReadOnly = True
        Me.DataGridView25.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView25.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col25_0, Me.Col25_1, Me.Col25_2, Me.Col25_3, Me.Col25_4, Me.Col25_5, Me.Col25_6})
        Me.DataGridView25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPageUserAdverts.Name = "TabPageUserAdverts"
        Me.TabPageUserAdverts.Text = "User adverts"
        Me.TabPageUserAdverts.Controls.Add(Me.DataGridView25)
        Me.TabControl2.TabPages.Add(Me.TabPageUserAdverts)
        Me.DataGridViewSCCMRunning.Name = "DataGridViewSCCMRunning"
        Me.DataGridViewSCCMRunning.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridViewSCCMRunning.AllowUserToAddRows = False
        Me.DataGridViewSCCMRunning.ReadOnly = True
        Me.DataGridViewSCCMRunning.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewSCCMRunning.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColSCCMRunning_0, Me.ColSCCMRunning_1, Me.ColSCCMRunning_2, Me.ColSCCMRunning_3, Me.Runningstate})
        Me.DataGridViewSCCMRunning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPageRunning.Name = "TabPageRunning"
        Me.TabPageRunning.Text = "Running jobs"
        Me.TabPageRunning.Controls.Add(Me.DataGridViewSCCMRunning)
        Me.TabControl2.TabPages.Add(Me.TabPageRunning)
        Me.DataGridView11.Name = "DataGridView11"
        Me.DataGridView11.Size = New System.Drawing.Size(1180, 260)
        Me.DataGridView11.AllowUserToAddRows = False
        Me.DataGridView11.ReadOnly = True
        Me.DataGridView11.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView11.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col11_0, Me.Col11_1, Me.Col11_2, Me.Col11_3})
        Me.DataGridView11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPageTaskSequences.Name = "TabPageTaskSequences"
        Me.TabPageTaskSequences.Text = "Task sequences"
        Me.TabPageTaskSequences.Controls.Add(Me.DataGridView11)
        Me.TabControl2.TabPages.Add(Me.TabPageTaskSequences)
        Me.PurchaseAmount.Items.AddRange(New Object() {"1 Admin License", "2 Admin Licenses", "3 Admin Licenses", "4 Admin Licenses", "5 Admin Licenses", "6 Admin Licenses", "7 Admin Licenses", "8 Admin Licenses", "9 Admin Licenses", "10 Admin Licenses", "11 Admin Licenses", "12 Admin Licenses", "13 Admin Licenses", "14 Admin Licenses", "15 Admin Licenses", "16 Admin Licenses", "17 Admin Licenses", "18 Admin Licenses", "19 Admin Licenses", "20 Admin Licenses", "21 Admin Licenses", "22 Admin Licenses", "23 Admin Licenses", "24 Admin Licenses", "25 Admin Licenses", "30 Admin Licenses", "35 Admin Licenses", "40 Admin Licenses", "45 Admin Licenses", "50 Admin Licenses", "75 Admin Licenses", "100 Admin Licenses", "150 Admin Licenses", "200 Admin Licenses", "250 Admin Licenses", "500 Admin Licenses", "750 Admin Licenses", "1000 Admin Licenses"})
        Me.Inst_RemDriveLetter.Items.AddRange(New Object() {"M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Me.Inst_RemDriveLetter.Text = "Z"
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Text = "Copy"
        Me.SoftwareMenu.Items.Add(Me.CopyToolStripMenuItem)
        Me.SoftwareMenu.Name = "SoftwareMenu"
        Me.DataGridView1.ContextMenuStrip = Me.SoftwareMenu
        Me.CopyGreenlnkSD.Name = "CopyGreenlnkSD"
        Me.CopyGreenlnkSD.Text = "Copy package name"
        Me.PackageMenu.Items.Add(Me.CopyGreenlnkSD)
        Me.PackageMenu.Name = "PackageMenu"
        Me.TorvevelSD.ContextMenuStrip = Me.PackageMenu
        Me.BackgroundWorkerSpinner.WorkerSupportsCancellation = True
        Me.ClientSize = New System.Drawing.Size(1240, 940)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TopPanel)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form5"
        Me.Text = "RDT"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents AliveButton As System.Windows.Forms.Panel
    Friend WithEvents Alive As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents Reboot As System.Windows.Forms.Label
    Friend WithEvents GetUptime As MetroFramework.Controls.MetroButton
    Friend WithEvents Minimise As MetroFramework.Controls.MetroButton
    Friend WithEvents Helpme As MetroFramework.Controls.MetroButton
    Friend WithEvents Button2 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button12 As MetroFramework.Controls.MetroButton
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Eventlog As MetroFramework.Controls.MetroButton
    Friend WithEvents RDP As MetroFramework.Controls.MetroButton
    Friend WithEvents BrowseAppslogs As MetroFramework.Controls.MetroButton
    Friend WithEvents CompMgmt As MetroFramework.Controls.MetroButton
    Friend WithEvents TaskSched As MetroFramework.Controls.MetroButton
    Friend WithEvents NSlookup As MetroFramework.Controls.MetroButton
    Friend WithEvents NLTEST As MetroFramework.Controls.MetroButton
    Friend WithEvents PaExec As MetroFramework.Controls.MetroButton
    Friend WithEvents PowershellCMD As MetroFramework.Controls.MetroButton
    Friend WithEvents ForceReboot As MetroFramework.Controls.MetroButton
    Friend WithEvents DefragC As MetroFramework.Controls.MetroButton
    Friend WithEvents CheckAntivirus As MetroFramework.Controls.MetroButton
    Friend WithEvents Button11 As MetroFramework.Controls.MetroButton
    Friend WithEvents CaptionMSIZAP As System.Windows.Forms.Label
    Friend WithEvents TextBoxMSIZAP As System.Windows.Forms.TextBox
    Friend WithEvents CaptionContact As System.Windows.Forms.Label
    Friend WithEvents EmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents PhoneNumber1 As System.Windows.Forms.TextBox
    Friend WithEvents PhoneNumber2 As System.Windows.Forms.TextBox
    Friend WithEvents MobileNumber As System.Windows.Forms.TextBox
    Friend WithEvents Purchase As MetroFramework.Controls.MetroButton
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label193 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents GETpcDETAILSnow As MetroFramework.Controls.MetroButton
    Friend WithEvents GatherBIOSInfo As MetroFramework.Controls.MetroButton
    Friend WithEvents GatherVideoInfo As MetroFramework.Controls.MetroButton
    Friend WithEvents GatherNetworkInfo As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportDataGridViewDetails As MetroFramework.Controls.MetroButton
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents GetSoftwareList As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportFullSoftwareList As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportSoftwareListMSI As MetroFramework.Controls.MetroButton
    Friend WithEvents MSIUNINSTALL As MetroFramework.Controls.MetroButton
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents SecurityPatchesBUT As MetroFramework.Controls.MetroButton
    Friend WithEvents OtherUpdates As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportPatches As MetroFramework.Controls.MetroButton
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents DeleteServiceButton As MetroFramework.Controls.MetroButton
    Friend WithEvents SetServiceStartAutomatic As MetroFramework.Controls.MetroButton
    Friend WithEvents SetServiceStartManual As MetroFramework.Controls.MetroButton
    Friend WithEvents SetServiceStartDisabled As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportServices As MetroFramework.Controls.MetroButton
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents GetSCCM2 As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportSCCMhistory As MetroFramework.Controls.MetroButton
    Friend WithEvents GETSCCM As MetroFramework.Controls.MetroButton
    Friend WithEvents AdvertisementsUser As MetroFramework.Controls.MetroButton
    Friend WithEvents SCCMRunningJobs As MetroFramework.Controls.MetroButton
    Friend WithEvents GetSCCMTaskSequences As MetroFramework.Controls.MetroButton
    Friend WithEvents SCCMMODE As MetroFramework.Controls.MetroButton
    Friend WithEvents GetSCCMinfo As MetroFramework.Controls.MetroButton
    Friend WithEvents ReRunAdvertMachine As MetroFramework.Controls.MetroButton
    Friend WithEvents ReRunAdvertUser As MetroFramework.Controls.MetroButton
    Friend WithEvents GetSCCMCacheSettings As MetroFramework.Controls.MetroButton
    Friend WithEvents openSCCMCache As MetroFramework.Controls.MetroButton
    Friend WithEvents ChangeCacheSizeButton As MetroFramework.Controls.MetroButton
    Friend WithEvents ChangeCacheDirectory As MetroFramework.Controls.MetroButton
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Button162 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button163 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button164 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button165 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button167 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button168 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button169 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button170 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button171 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button172 As MetroFramework.Controls.MetroButton
    Friend WithEvents SCCMCertMaintTask As MetroFramework.Controls.MetroButton
    Friend WithEvents Button173 As MetroFramework.Controls.MetroButton
    Friend WithEvents SCCMREPAIRWMI As MetroFramework.Controls.MetroButton
    Friend WithEvents Button9162 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button9163 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button9164 As MetroFramework.Controls.MetroButton
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents cmdRefresh As MetroFramework.Controls.MetroButton
    Friend WithEvents endprocessbutton As MetroFramework.Controls.MetroButton
    Friend WithEvents Exporttaskmanager As MetroFramework.Controls.MetroButton
    Friend WithEvents ProcessorUsage As MetroFramework.Controls.MetroButton
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Groups As MetroFramework.Controls.MetroButton
    Friend WithEvents Button5 As MetroFramework.Controls.MetroButton
    Friend WithEvents userlistbutton As MetroFramework.Controls.MetroButton
    Friend WithEvents CaptionGroupsValue1 As System.Windows.Forms.Label
    Friend WithEvents CaptionGroupsValue2 As System.Windows.Forms.Label
    Friend WithEvents addlocaluser As MetroFramework.Controls.MetroButton
    Friend WithEvents removeuser As MetroFramework.Controls.MetroButton
    Friend WithEvents adduser As MetroFramework.Controls.MetroButton
    Friend WithEvents removelocaluser As MetroFramework.Controls.MetroButton
    Friend WithEvents adddomaintolocal As MetroFramework.Controls.MetroButton
    Friend WithEvents removedomainfromlocal As MetroFramework.Controls.MetroButton
    Friend WithEvents Addlocalgroup As MetroFramework.Controls.MetroButton
    Friend WithEvents removelocalgroup As MetroFramework.Controls.MetroButton
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents DISK_DETAILS As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportDISK_DETAILS As MetroFramework.Controls.MetroButton
    Friend WithEvents Button13 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button14 As MetroFramework.Controls.MetroButton
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents GetPrinters As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportUserDetails As MetroFramework.Controls.MetroButton
    Friend WithEvents RDTReadWriteRegistry As MetroFramework.Controls.MetroButton
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents DetectAPPV As MetroFramework.Controls.MetroButton
    Friend WithEvents OpenAPPVlog As MetroFramework.Controls.MetroButton
    Friend WithEvents Button66 As MetroFramework.Controls.MetroButton
    Friend WithEvents Button3 As MetroFramework.Controls.MetroButton
    Friend WithEvents ExportFileTypes As MetroFramework.Controls.MetroButton
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Gather1EResults As MetroFramework.Controls.MetroButton
    Friend WithEvents OpenNomad As MetroFramework.Controls.MetroButton
    Friend WithEvents OpenNomadLogFile As MetroFramework.Controls.MetroButton
    Friend WithEvents PXEFolderOpen As MetroFramework.Controls.MetroButton
    Friend WithEvents PXElogOpen As MetroFramework.Controls.MetroButton
    Friend WithEvents OpenTftrootImages As MetroFramework.Controls.MetroButton
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents InstallVNC As MetroFramework.Controls.MetroButton
    Friend WithEvents ConnectVNC As MetroFramework.Controls.MetroButton
    Friend WithEvents CloseVNC As MetroFramework.Controls.MetroButton
    Friend WithEvents Label191 As System.Windows.Forms.Label
    Friend WithEvents CaptionTicket As System.Windows.Forms.Label
    Friend WithEvents SaveEMAnumber As MetroFramework.Controls.MetroButton
    Friend WithEvents RetrieveEMAnumber As MetroFramework.Controls.MetroButton
    Friend WithEvents CaptionPCnumber As System.Windows.Forms.Label
    Friend WithEvents CaptionShare As System.Windows.Forms.Label
    Friend WithEvents torvevellistpackages As MetroFramework.Controls.MetroButton
    Friend WithEvents CaptionPackage As System.Windows.Forms.Label
    Friend WithEvents CaptionDriveLetter As System.Windows.Forms.Label
    Friend WithEvents REMCOMPackageFromDOMAIN As MetroFramework.Controls.MetroButton
    Friend WithEvents PAEXECPackageFromLocal As MetroFramework.Controls.MetroButton
    Friend WithEvents RunAnyCommand As MetroFramework.Controls.MetroButton
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker6 As System.ComponentModel.BackgroundWorker
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TopPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SoftwareMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PackageMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyGreenlnkSD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPageRemote As System.Windows.Forms.TabPage
    Friend WithEvents FlowRemote As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageDetails As System.Windows.Forms.TabPage
    Friend WithEvents FlowDetails As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageSoftware As System.Windows.Forms.TabPage
    Friend WithEvents FlowSoftware As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageUpdates As System.Windows.Forms.TabPage
    Friend WithEvents FlowUpdates As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageServices As System.Windows.Forms.TabPage
    Friend WithEvents FlowServices As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageSCCM As System.Windows.Forms.TabPage
    Friend WithEvents FlowSCCM As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageSCCMActions As System.Windows.Forms.TabPage
    Friend WithEvents FlowSCCMActions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageProcesses As System.Windows.Forms.TabPage
    Friend WithEvents FlowProcesses As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageUsers As System.Windows.Forms.TabPage
    Friend WithEvents FlowUsers As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageDisks As System.Windows.Forms.TabPage
    Friend WithEvents FlowDisks As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageUser As System.Windows.Forms.TabPage
    Friend WithEvents FlowUser As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageAppV As System.Windows.Forms.TabPage
    Friend WithEvents FlowAppV As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPage1E As System.Windows.Forms.TabPage
    Friend WithEvents Flow1E As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageAssistance As System.Windows.Forms.TabPage
    Friend WithEvents FlowAssistance As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageHelpdesk As System.Windows.Forms.TabPage
    Friend WithEvents FlowHelpdesk As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPagePackages As System.Windows.Forms.TabPage
    Friend WithEvents FlowPackages As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TabPageHistory As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMachineAdverts As System.Windows.Forms.TabPage
    Friend WithEvents TabPageUserAdverts As System.Windows.Forms.TabPage
    Friend WithEvents TabPageRunning As System.Windows.Forms.TabPage
    Friend WithEvents TabPageTaskSequences As System.Windows.Forms.TabPage
    Friend WithEvents ColDetails_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDetails_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col1_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col1_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col1_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col6_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col6_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col6_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col6_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col7_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col7_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col7_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col7_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8_4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8_5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8_6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col9_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col9_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col9_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col9_4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col9_5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col10_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col10_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col10_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col10_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col11_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col11_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col11_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col11_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col25_6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk_4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk_5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk_6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk2_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk2_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDisk2_4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColPrinters_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColPrinters_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColPrinters_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNetwork_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNetwork_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNetwork_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColODBC_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColODBC_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColODBC_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSCCMRunning_0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSCCMRunning_1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSCCMRunning_2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSCCMRunning_3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lvwProcessesColumn0 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwProcessesColumn1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwProcessesColumn2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwProcessesColumn3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewProcessorUsageColumn0 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewProcessorUsageColumn1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewProcessorUsageColumn2 As System.Windows.Forms.ColumnHeader
End Class
