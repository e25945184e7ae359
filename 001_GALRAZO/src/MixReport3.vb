Imports ADODB
Partial Public Class MixReport3

    Public Sub loadMRPBalanceOnly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                  ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                        ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                        ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                        ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                        ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        If RefreshReport.Checked = True And ReportReload = True Then
            GlobalInfo.tmpentercnt = True
            GlobalInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            If bcApp.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                bkstkcond = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                bkstkcond = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            LableHading.Text = "MRP Wise Closing Stock - Balance Only"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim part1 As Boolean = False
            Dim part2 As Boolean = False
            Dim part3 As Boolean = False
            Dim part4 As Boolean = False
            Dim part5 As Boolean = False
            Dim part6 As Boolean = False
            Dim part7 As Boolean = False
            If bcApp.udtInvMRPDet.MaintainSalePrice = True And ReportFilters(15) = "Y" Then
                If bcApp.udtInvMRPDet.NoofSalePriceFld = 1 Then
                    part1 = True
                ElseIf bcApp.udtInvMRPDet.NoofSalePriceFld = 2 Then
                    part1 = True
                    part2 = True
                Else
                    part1 = True
                    part2 = True
                    part3 = True
                End If
            End If

            If ReportFilters(13) = "All" Then
                part4 = True
                If bcApp.AltUnit = True Then
                    part5 = True
                End If
                If bcApp.SubUnit = True Then
                    part6 = True
                End If
            ElseIf ReportFilters(13) = "Main" Then
                part4 = True
            ElseIf ReportFilters(13) = "Alternate" Then
                part5 = True
            ElseIf ReportFilters(13) = "Sub" Then
                part6 = True
            End If

            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

            MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)

            If part1 = True Then
                MastList.Columns.Add("SalePrice1", 100, HorizontalAlignment.Right)
            End If
            If part2 = True Then
                MastList.Columns.Add("SalePrice2", 100, HorizontalAlignment.Right)
            End If
            If part3 = True Then
                MastList.Columns.Add("SalePrice3", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters(16) = "Y" Then part7 = True
            If part7 = True Then
                MastList.Columns.Add("UBC NO ", 100, HorizontalAlignment.Left)
            End If

            If ReportFilters(13) = "All" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(12) = "Y" Then MastList.Columns.Add("Main Avg.Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
                End If

                If part5 = True Then
                    MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(12) = "Y" Then
                            MastList.Columns.Add("Alt. Avg.Price", 100, HorizontalAlignment.Right)
                        End If
                        MastList.Columns.Add("Alt. Amount", 100, HorizontalAlignment.Right)
                    End If
                End If

                If part6 = True Then
                    MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(12) = "Y" Then
                            MastList.Columns.Add("Sub Avg.Price", 100, HorizontalAlignment.Right)
                        End If
                        MastList.Columns.Add("Sub Amount", 100, HorizontalAlignment.Right)
                    End If
                End If
            Else
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(12) = "Y" Then
                        MastList.Columns.Add("Avg.Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            If ReportFilters(0) = "ONE" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                End If
            ElseIf ReportFilters(0) = "GROUP" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                End If
            ElseIf ReportFilters(0) = "ALL" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                End If

            ElseIf ReportFilters(0) = "CATEGORY" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                End If

            End If

            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Material Center Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "Material Center : ALL"

            End If


            If GlobalInfo.Comp_CompanyDateType = SpecialDateType Then
                Lbl_Header3.Text = "Report As On : " & FormatSpecialDate(CDate(ReportFilters(9)))
            Else
                Lbl_Header3.Text = "Report As On : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If

            If bcApp.EnableBin = True Then
                If ReportFilters(6) = "ONE" Then
                    Lbl_Header5.Text = "Bin Name : " & ReportFilters(8)
                ElseIf ReportFilters(6) = "Under MC" Then
                    Lbl_Header5.Text = "Bin Under MC : " & ReportFilters(7)
                ElseIf ReportFilters(6) = "ALL" Then
                    Lbl_Header5.Text = "ALL Bin"
                End If
            End If

            ApplyColumnSettings("MRPBalanceOnly", MastList)


            Dim PrintArray(40) As String

            Dim MainQty, AltQty, SubQty As Double
            Dim sbamount As Double
            Dim ob, mobavgprice, mtclamnt As Double
            MainQty = 0 : AltQty = 0 : SubQty = 0
            sbamount = 0
            ob = 0 : mobavgprice = 0 : mtclamnt = 0
            Dim strsql As String
            strsql = "  SELECT rectype,itemcode,mastercode1,bincode"
            If part7 = True Then
                strsql += "  ,bcn"
            End If
            strsql += " ,(select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & bkstkcond

            strsql += " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & "))  and imrp.itemcode=itemmrpwisedetails.itemcode  and  imrp.mrp=itemmrpwisedetails.mrp "
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as mclqty "

            strsql += " ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as munit "

            strsql += " ,(select sum(AltQty) from itemmrpwisedetails as imrp where imrp." & bkstkcond & " and imrp.vchcode "
            strsql += " not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & ")) and imrp.itemcode=itemmrpwisedetails.itemcode and  imrp.mrp=itemmrpwisedetails.mrp"
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If

            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as aclqty "
            strsql += " ,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as aunit "
            strsql += " ,(select sum(SubQty) from itemmrpwisedetails as imrp where imrp." & bkstkcond & "  and imrp.vchcode "
            strsql += "  not in (select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & ")) and imrp.itemcode=itemmrpwisedetails.itemcode  and  imrp.mrp=itemmrpwisedetails.mrp "
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If

            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as sclqty "


            strsql += " ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as sunit "

            strsql += " ,(select sum(v3) from itemmrpwisedetails as imrp where imrp." & bkstkcond
            strsql += " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & "))  and imrp.itemcode=itemmrpwisedetails.itemcode  and  imrp.mrp=itemmrpwisedetails.mrp "
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If

            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as amount "
            strsql += " ,(select " & ReportFilters(10) & " from master1 as m where m.code=itemmrpwisedetails.itemcode)as Iname"
            strsql += "  ,mrp "
            If part1 = True Then
                strsql += " ,saleprice1 as sp1 "
            End If

            If part2 = True Then
                strsql += " ,saleprice2 as sp2 "
            End If

            If part3 = True Then
                strsql += " ,saleprice3 as sp3 "
            End If
            strsql += " from itemmrpwisedetails where " & bkstkcond & " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & "  and srno<>0   "
            If ReportFilters(0) = "ALL" Then

            ElseIf ReportFilters(0) = "ONE" Then
                strsql += " and  itemcode in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                strsql += "  and itemcode in (select code from master1 where mastertype=6 and parentgrp in (" & getGrpCodeForRep(ReportFilters(1)) & "-1 )) "
            ElseIf ReportFilters(0) = "SELECTED" Then
                strsql += "  and itemcode in (" & GlobalInfo.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                strsql += " and itemcode in (select mastercode from mastercategory where  catecode = " & _
                MasterSvc.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If
            If bcApp.EnableBin = True Then
                If ReportFilters(6) = "ALL" Then

                ElseIf ReportFilters(6) = "Under MC" Then
                    strsql += " and mastercode1 = " & MasterSvc.MasterName2Code(ReportFilters(7), 11, 0)
                ElseIf ReportFilters(6) = "ONE" Then
                    strsql += " and Bincode = " & MasterSvc.MasterName2Code(ReportFilters(8), 130, 0)
                End If
            End If
            If ReportFilters(3) = "ALL" Then

            ElseIf ReportFilters(3) = "ONE" Then
                strsql += " and  mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                strsql += "  and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGrpCode(ReportFilters(4)) & "-1 )) "
            ElseIf ReportFilters(3) = "SELECTED" Then
                strsql += "  and mastercode1 in (" & GlobalInfo.TempSelectedMC & ") "
            End If

            strsql += " group by rectype,itemcode,mrp ,mastercode1,bincode  "


            If part1 = True Then
                strsql += " ,saleprice1 "
            End If

            If part2 = True Then
                strsql += " ,saleprice2 "
            End If

            If part3 = True Then
                strsql += " ,saleprice3 "
            End If
            If part7 = True Then
                strsql += ", bcn"
            End If
            If ReportFilters(14) = "Y" Then
                strsql += "  union all  select rectype,code ,mastercode1,bincode"
                If part7 = True Then
                    strsql += ", '' as bcn"
                End If
                strsql += " ,sum(mclqty1) as mclqty"
                strsql += " ,munit "
                strsql += " ,sum(aclqty1) as aclqty"
                strsql += " ,aunit "


                strsql += " ,sum(sclqty1) as sclqty"
                strsql += " ,sunit "

                strsql += " ,sum(amount1) as amount," & ReportFilters(10) & ",mrp"
                If part1 = True Then
                    strsql += " , sp1 "
                End If


                If part2 = True Then
                    strsql += " , sp2 "
                End If

                If part3 = True Then
                    strsql += " , sp3 "
                End If

                strsql += " from (   select 0 as rectype,code ,0 as mastercode1, 0 as bincode"
                strsql += " ,sum(v2) as mclqty1"
                strsql += " ,(select name from master1 as m where m.code=master1.v1)as munit "

                strsql += " ,sum(v7) as aclqty1"
                strsql += " ,(select name from master1 as m where m.code=master1.v4)as aunit "

                strsql += " ,sum(v11) as sclqty1"
                strsql += ",(select name from master1 as m where m.code=master1.v8)as sunit "


                strsql += " , sum(v3)as amount1," & ReportFilters(10) & ",0 as mrp"
                If part1 = True Then
                    strsql += " , 0 as sp1 "
                End If


                If part2 = True Then
                    strsql += " , 0 as sp2 "
                End If

                If part3 = True Then
                    strsql += " , 0 as sp3 "
                End If


                strsql += "  from master1 where mastertype=6 and b8=0 "
                If ReportFilters(0) = "ALL" Then

                ElseIf ReportFilters(0) = "ONE" Then
                    strsql += " and  (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')  "
                ElseIf ReportFilters(0) = "GROUP" Then
                    strsql += "  and  parentgrp in (" & getGrpCodeForRep(ReportFilters(1)) & "-1 ) "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    strsql += "  and code in (" & GlobalInfo.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    strsql += " and code in (select mastercode from mastercategory where  catecode = " & _
                    MasterSvc.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If
                strsql += "  group by code," & ReportFilters(10) & " "
                strsql += " ,v1 "
                strsql += " ,v4 "
                strsql += " ,v8 "

                strsql += " union all select 0 as rectype,code ,(select top 1 mastercode2 from tran2 where mastercode1 = master1.code) as mastercode1, 0 as bincode "
                strsql += " ,(select sum(v145) from tran2  as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") " _
                            & " and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & ")) "
                strsql += "  and t.trantype=1 and t.mastercode1=code " _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " ) as mclqty1"

                strsql += " ,(select name from master1 as m where m.code=master1.v1)as munit"

                strsql += " ,(select sum(v146) from tran2 as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ")" _
                        & " and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & ")) "
                strsql += "  and  t.trantype=1 and t.mastercode1=code " _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " )  as aclqty1"

                strsql += " ,(select name from master1  as m where m.code=master1.v4)as aunit"

                strsql += " ,(select sum(v147) from tran2 as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ")" _
                        & " and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & ")) "
                strsql += "  and t.trantype=1 and t.mastercode1=code " _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " )  as sclqty1"

                strsql += " ,(select name from master1 as m where m.code=master1.v8)as sunit"

                strsql += " , (select sum(v151) from tran2 as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ")" _
                        & " and t.vchtype in(" & VchType.CreditNote & "," & VchType.SaleInvoice & ")) "
                strsql += " and t.trantype=1 and t.mastercode1=code" _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " ) as amount1 ," & ReportFilters(10) & ",0 as mrp"

                If part1 = True Then
                    strsql += " , 0 as sp1 "
                End If


                If part2 = True Then
                    strsql += " , 0 as sp2 "
                End If

                If part3 = True Then
                    strsql += " , 0 as sp3 "
                End If

                strsql += " from master1 where mastertype=6 and b8=0 "
                If ReportFilters(0) = "ALL" Then

                ElseIf ReportFilters(0) = "ONE" Then
                    strsql += " and  (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')  "
                ElseIf ReportFilters(0) = "GROUP" Then
                    strsql += "  and  parentgrp in (" & getGrpCodeForRep(ReportFilters(1)) & "-1 ) "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    strsql += "  and code in (" & GlobalInfo.TempSelectedItem & ") "

                ElseIf ReportFilters(0) = "CATEGORY" Then
                    strsql += " and code in (select mastercode from mastercategory where  catecode = " & _
                    MasterSvc.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                strsql += " group by code," & ReportFilters(10) & " "
                strsql += " ,v1 "
                strsql += " ,v4 "
                strsql += " ,v8 "
                strsql += " ) as v   group by code," & ReportFilters(10) & ",rectype,mrp ,mastercode1,bincode "
                strsql += " , munit "
                strsql += " , aunit "
                strsql += " , sunit "

                If part1 = True Then
                    strsql += " , sp1 "
                End If


                If part2 = True Then
                    strsql += " , sp2 "
                End If

                If part3 = True Then
                    strsql += " , sp3 "
                End If

            End If

            Dim x As Integer = 0
            Dim newitemcode2 As Long = -1
            Dim rs As New ADODB.Recordset

            rs = QueryExec.RunSqlQueryReturn(strsql, 1)

            UFPB = 1
            Do While Not rs.EOF
                If GlobalInfo.reportAbort = True Then Exit Do
                PrgressBar.Value = CInt((UFPB / rs.RecordCount) * 100)

                UFPB = UFPB + 1

                PrintArray(0) = ""
                PrintArray(1) = ""
                PrintArray(2) = ""
                PrintArray(3) = ""
                PrintArray(4) = ""
                PrintArray(5) = ""
                PrintArray(6) = ""
                PrintArray(7) = ""
                PrintArray(8) = ""
                PrintArray(9) = ""
                PrintArray(10) = ""
                PrintArray(11) = ""
                PrintArray(12) = ""
                PrintArray(13) = ""
                PrintArray(14) = ""
                PrintArray(15) = ""
                PrintArray(16) = ""
                PrintArray(17) = ""
                PrintArray(18) = ""
                PrintArray(19) = ""
                If IsDBNull(rs.Fields("mclqty").Value) = False Then
                    MainQty = rs.Fields("mclqty").Value
                End If
                If IsDBNull(rs.Fields("aclqty").Value) = False Then
                    AltQty = rs.Fields("aclqty").Value
                End If
                If IsDBNull(rs.Fields("sclqty").Value) = False Then
                    SubQty = rs.Fields("sclqty").Value
                End If

                If IsDBNull(rs.Fields("amount").Value) = False Then
                    sbamount = rs.Fields("amount").Value
                End If
                x = 0
                ob = 0 : mtclamnt = 0
                mobavgprice = 0
                ob = CDbl(LetterForm1(sbamount / MainQty, 2))
                mobavgprice = CDbl(LetterForm1(sbamount / AltQty, 2))
                mtclamnt = CDbl(LetterForm1(sbamount / SubQty, 2))
                If MainQty <> 0 Or AltQty <> 0 Or SubQty <> 0 Then

                    If newitemcode2 <> rs.Fields("itemcode").Value Then
                        If IsDBNull(rs.Fields("Iname").Value) = False Then
                            PrintArray(x) = rs.Fields("Iname").Value
                        End If
                        x += 1
                    Else
                        PrintArray(x) = ""
                        x += 1
                    End If


                    newitemcode2 = rs.Fields("itemcode").Value
                    If IsDBNull(rs.Fields("mrp").Value) = False Then
                        PrintArray(x) = LetterForm1(rs.Fields("mrp").Value, 2)
                    End If
                    x += 1

                    If part1 = True Then
                        If IsDBNull(rs.Fields("sp1").Value) = False Then
                            PrintArray(x) = LetterForm1(rs.Fields("sp1").Value, 2)
                        End If
                        x += 1
                    End If

                    If part2 = True Then
                        If IsDBNull(rs.Fields("sp2").Value) = False Then
                            PrintArray(x) = LetterForm1(rs.Fields("sp2").Value, 2)
                        End If
                        x += 1
                    End If

                    If part3 = True Then
                        If IsDBNull(rs.Fields("sp3").Value) = False Then
                            PrintArray(x) = LetterForm1(rs.Fields("sp3").Value, 2)
                        End If
                        x += 1
                    End If

                    If part7 = True Then
                        If IsDBNull(rs.Fields("bcn").Value) = False Then
                            PrintArray(x) = rs.Fields("bcn").Value
                        End If
                        x += 1
                    End If
                    If part4 = True Then
                        PrintArray(x) = LetterForm1(MainQty, 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                        Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(MainQty), 2)

                        x += 1
                        If IsDBNull(rs.Fields("munit").Value) = False Then
                            PrintArray(x) = rs.Fields("munit").Value
                        End If
                        x += 1
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(12) = "Y" Then
                                If ob > 0 Then
                                    PrintArray(x) = ob
                                    x += 1
                                Else
                                    PrintArray(x) = CStr(ob * -1)
                                    x += 1
                                End If
                            End If
                            If sbamount > 0 Then


                                PrintArray(x) = LetterForm1(sbamount, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            Else
                                PrintArray(x) = LetterForm1(sbamount * -1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            End If

                            x += 1
                        End If
                    End If

                    If part5 = True Then
                        PrintArray(x) = LetterForm1(AltQty, 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                        Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(AltQty), 2)
                        x += 1
                        If IsDBNull(rs.Fields("aunit").Value) = False Then
                            PrintArray(x) = rs.Fields("aunit").Value
                        End If
                        x += 1
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(12) = "Y" Then
                                If mobavgprice > 0 Then
                                    PrintArray(x) = mobavgprice
                                    x += 1
                                Else
                                    PrintArray(x) = CStr(mobavgprice * -1)
                                    x += 1
                                End If
                            End If
                            If sbamount > 0 Then


                                PrintArray(x) = LetterForm1(sbamount, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            Else
                                PrintArray(x) = LetterForm1(sbamount * -1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            End If

                            x += 1
                        End If
                    End If
                    If part6 = True Then
                        PrintArray(x) = LetterForm1(SubQty, 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                        Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(SubQty), 2)
                        x += 1
                        If IsDBNull(rs.Fields("sunit").Value) = False Then
                            PrintArray(x) = rs.Fields("sunit").Value
                        End If
                        x += 1
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(12) = "Y" Then
                                If mtclamnt > 0 Then
                                    PrintArray(x) = mtclamnt
                                    x += 1
                                Else
                                    PrintArray(x) = CStr(mtclamnt * -1)
                                    x += 1
                                End If

                            End If
                            If sbamount > 0 Then


                                PrintArray(x) = LetterForm1(sbamount, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            Else
                                PrintArray(x) = LetterForm1(sbamount * -1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            End If

                            x += 1
                        End If
                    End If

                    Dim itm As New ListViewItem(PrintArray)

                    itm.Tag = "MRPWiseStockLedger;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" _
                    & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" _
                    & ReportFilters(8) & ";" & Format(GlobalInfo.Comp_FYBegin, "dd-MM-yyyy") & ";" & ReportFilters(9) & ";" & "Y" & ";" _
                    & rs.Fields("mrp").Value & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & "; F4 - ;" _
                    & rs.Fields("itemcode").Value & ";" & rs.Fields("mastercode1").Value & ";" & rs.Fields("bincode").Value & ";" _
                    & MainQty & ";" & AltQty & ";" & SubQty & ";" & ReportFilters(16)

                    MastList.Items.Add(itm)

                End If

                rs.MoveNext()

            Loop

            GlobalInfo.tmpentercnt = True
            GlobalInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
