' Builds a supplier-with-product report on the form's grid. It clears the grid, asks for a date
' filter, pushes the report's parameters onto a display stack, then has the SUB routine fill the
' grid. It returns the new stack state in a ListDictionary.
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Math
Imports System.Collections.Specialized
Imports System.String
Imports System.Data.OleDb
Partial Public Class ReportEssNet
  Function SK_ProductSupplierListAll_280809(ByVal myform As Object, ByVal constring As String,ByVal UseReportDateUniv As Object ,ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object,ByVal DispRecord As Object(,),ByVal LoginOperator As String,Optional ByVal RptMenuPath as String= "",Optional ByVal RptLegend as String= "") As Object
    'Supplier List with Product 
      On Error Resume Next
      Dim cn As New System.Data.OleDb.OleDbConnection
      cn.ConnectionString = constring
      cn.Open()

      Dim Dlist As New ListDictionary
      Dim dg As New DataGrid

      myform.dg.rows.clear()
      myform.dg.columns.clear()
       
      myform.lblGSTR.text = ""

       Dim CDFlg As Boolean = false

       JK_ModCommonForAll.Sk_CallDateDialog (CDFlg) 'add for CallDateFilter 2013/09/28

        ' If the date dialog leaves the flag True, the report stops here and returns Nothing
        ' instead of the dictionary.
        if CDFlg = True Then 
          cn.Close()
       	return	nothing
        End if 

       P_Dt1 = format(cdt1,"yyyy/MM/dd")
  	   P_Dt2 = format(cdt2,"yyyy/MM/dd")

        
        ' DispStack is passed by value, so the caller gets the new depth only through key "1" of
        ' the returned dictionary.
        DispStack = DispStack  + 1
        DispRecord(DispStack,0 ) = "Supplier List With Product|PMS|" & cstr(3) 
        DispRecord(DispStack,1) = myform
        DispRecord(DispStack,2) = constring 
   
				DispRecord(DispStack,3) = CStr(P_Dt1)	
				DispRecord(DispStack,4) = CStr(P_Dt2)
				DispRecord(DispStack,5) = CStr(cdt1)	
				DispRecord(DispStack,6) = CStr(cdt2)    
      
        SK_ProductSupplierListAll_280809SUB (myform,constring,P_Dt1,P_Dt2,cddt1,cddt2,dtMain,LoginOperator,"","",0)
       
      Dlist.clear()
      Dlist.add("1",DispStack)
      Dlist.add("2",DispRecord) 
      cn.Close()   
     return Dlist 
  	End Function

End Class
