' Numbers window and screen kinds in blocks. Implicit members count up by one from the last
' explicit value, so the first block runs from Main = 1 upward, and later blocks restart at 1001,
' 1101 and 2001.
Namespace Old
''' <summary>
''' 閲覧履歴種別
''' </summary>
Public Enum WindowTypes As Integer
    ''' <summary>閲覧履歴なし</summary>
    Main = 1
    ''' <summary>顧客詳細</summary>
    CustomerData
    ''' <summary>問い合わせ履歴一覧</summary>
    ContactUs
    ''' <summary>問い合わせ履歴詳細</summary>
    ContactUsData
    ''' <summary>スケジュール</summary>
    Schedule
    ''' <summary>スケジュール詳細</summary>
    ScheduleData
    ''' <summary>アラーム一覧</summary>
    AlermList
    ''' <summary>アラーム詳細</summary>
    AlermData
    ''' <summary>出力回数</summary>
    ExportCount
    DropItemCount
    ''' <summary>
    ''' Last takes 11, right after DropItemCount at 10, so any member inserted above it shifts
    ''' Last's value.
    ''' </summary>
    Last
    ''' <summary>
    ''' Forms from here count up to FormEditRegularData at 1030, leaving 1031 to 1100 free before
    ''' the save block.
    ''' </summary>
    FormSales = 1001
    ucMitsumoriData
    ucOrderData
    ucSalesData
    ucSeikyuData
    ucNyukinData
    ucCustomerData
    FormEditMitsumoriData
    FormEditOrderData
    FormEditSalesData
    FormEditSeikyuData
    FormEditNyukinData
    FormPrintMitsumori
    FormPrintOrder
    FormPrintSales
    FormPrintSeikyu
    FormMasterCompany
    FormMasterCustomerSales
    FormMasterDepositType
    FormMasterMitsumori
    FormMasterPayee
    FormMasterProduct
    FormBulkEditMasterCustomerSales
    FormBulkEditMasterProduct
    FormEditMasterCustomerSales
    FormEditMasterDepositType
    FormEditMasterPayee
    FormEditMasterProduct
    FormEditMasterSetProduct
    FormEditRegularData
    ''' <summary>
    ''' Save and pass entries take 1101 to 1109.
    ''' </summary>
    MitsumoriSave = 1101
    MitsumoriPass
    OrderSave
    OrderPass
    OrderTogether
    SalesSave
    SeikyuSave
    NyukinSave
    RegularSave
    ''' <summary>
    ''' Project and customer forms take 2001 to 2009.
    ''' </summary>
    FormProject = 2001
    FormEditProject
    FormProspectiveAndOrder
    FormProspectiveAndOrderAllTab
    FormProspectiveAndOrderTantouTab
    FormProspectiveAndOrderCustomerTab
    FormCustomer
    DialogEstimateList
    DialogOfficialView
End Enum
End Namespace
