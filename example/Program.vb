Imports System.Xml
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.common.F4Service

''' <summary>
''' The host's part: a form with a panel built from layout.xml and bound to data.xml. OK commits the
''' panel and writes the data document to standard output.
''' </summary>
Module Program
    Sub Main()
        Dim lFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim lLayout As New XmlDocument
        lLayout.Load(IO.Path.Combine(lFolder, "layout.xml"))
        Dim lData As New XmlDocument
        lData.Load(IO.Path.Combine(lFolder, "data.xml"))
        Dim lNSMgr As New XmlNamespaceManager(lData.NameTable)
        lNSMgr.AddNamespace("bi", lData.DocumentElement.GetNamespaceOfPrefix("bi"))
        ' The host hands its value help dialogs in, here a plain input box for the customer.
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:CUSTOMER", New IF_F4StandardInterfaces.F4DialogReturnValueService(Function(iValue, iOwner) InputBox("Customer", "Value help", iValue)))

        Dim lForm As New Form
        lForm.Text = "Example"
        Dim lPanel As New BExConfigurableControl
        lForm.Controls.Add(lPanel)
        lPanel.Init(lLayout.DocumentElement, lData.DocumentElement, False, lNSMgr)
        lForm.ClientSize = New Drawing.Size(lPanel.Width, lPanel.Height + 40)

        Dim lOK As New Button
        lOK.Text = "OK"
        lOK.SetBounds(lPanel.Width - 90, lPanel.Height + 8, 80, 24)
        AddHandler lOK.Click, Sub()
                                  lPanel.ValidateInput()
                                  Console.WriteLine(lData.OuterXml)
                                  lForm.Close()
                              End Sub
        lForm.Controls.Add(lOK)
        lForm.AcceptButton = lOK
        Application.Run(lForm)
    End Sub
End Module
