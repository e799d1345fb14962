' Holds application-wide state shared by the address-book, memo, finance and tray-icon code, plus
' standalone helpers for text and numbers. The helpers turn Chinese characters into pinyin or
' initials, approximate decimals as fractions, and read and check ID-card numbers. They also spell
' dates and amounts in Chinese numerals or English words and convert between number bases. Chinese
' amounts flow from CUMoney or CCNumber into CUNumber, which cuts the integer into four-digit
' groups for ConvertThousand and hands decimal digits to CUNUM; English amounts flow from EUMoney
' through EUNumber, ConvertHundreds, ConvertTens and ConvertDigit. The memo handlers and tray
' routines look up Foxtable forms, controls, tables and menus by name, and the tray icon, its menu
' and the minimize-to-tray behaviour only work after InitNotifyIcon has run.
Option Compare Text
Imports System.Math
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Foxtable
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon

Imports System.Security.Cryptography
Imports System.Text
Imports VB = Microsoft.VisualBasic

Public Module UserCode
	''' <summary>
	''' Used as the caption of this module's message boxes.
	''' </summary>
	Public AppName As String = "奕新精英商务助理"
	
	''' <summary>
	''' Type of AddrOperateFlag and MemoOperateFlag, both of which start at None_Record.
	''' </summary>
	Public Enum OperateRec
		None_Record
		Cut_Record
		Copy_Record
		Modify_Record
	End Enum
	
	'是否是正式版本，设置为True时，程序会检查软件机器码等信息	
	Public bReleaseVersion As Boolean = True
	
	Public AppMutex As Threading.Mutex
	
	'保存于系统目录下的数据库名称
	Public SysDBConnectName As String = "奕新精英商务助理数据库"
	Public SysDBFileName As String = "SysDB.mdb"
	Public SysConfigFile As String = "ECSPBA.ini"
	Public SysDBPassWord As String = "<SYS_DB_PASSWORD>"
	'存储掩码设置等信息的数据库名称
	Public InitDBConnectName As String = ""
	
	Public EncryptKey1 As String = "<ENCRYPT_KEY_1>"
	Public EncryptKey2 As String = "<ENCRYPT_KEY_2>"
	Public DBEncryptKey1 As String = "<DB_ENCRYPT_KEY_1>"
	Public DBEncryptKey2 As String = "<DB_ENCRYPT_KEY_2>"
	Public SoftUserEncryptKey1 As String = "<SOFT_USER_ENCRYPT_KEY_1>"
	Public SoftUserEncryptKey2 As String = "<SOFT_USER_ENCRYPT_KEY_2>"
	Public SoftEncryptKey1 As String = "<SOFT_ENCRYPT_KEY_1>"
	Public SoftEncryptKey2 As String = "<SOFT_ENCRYPT_KEY_2>"
	
	'记录是否已经登陆成功
	Public bHasLogin As Boolean
	
	'列宽方案用到的名称
	Public WidthSetTblName As String
	
	'窗口变量
	Public frmFinance As Foxtable.WinForm.Form
	
	Public WithEvents BtnShowDayTime As RibbonButton
	Public WithEvents BtnShowUser As RibbonButton
	Public WithEvents BtnShowDBInfo As RibbonButton
	
	'通讯录窗口的变量
	Public gRunDateTime As DateTime = Now
	
    Public CurrentAddrNode As Foxtable.WinForm.TreeNode '当前选中的通讯录组织机构节点
    Public CurrentAddrNodeType As String
    Public CurrentAddrNodeID As Integer
    Public AddrOperateFlag As OperateRec = OperateRec.None_Record
    ''' <summary>
    ''' Created once when the module loads, so every caller shares this single list.
    ''' </summary>
    Public CurrentAddrNodeIDSet As New List(Of Integer) '保存当前选中的所有组织机构ID，用于查询通讯录记录过滤
    Public AddrTabIndex As Integer = 1
    
    Public ProcAddrNode As Foxtable.WinForm.TreeNode '保留原来处理的节点，恢复时要用到
    Public ProcAddrNodeType As String
    Public ProcAddrNodeID As Integer
    ''' <summary>
    ''' -1 is the starting value, before any import has set a parent.
    ''' </summary>
    Public ImportParentID As Integer = -1'保存导入通讯录记录时的父节点ID

    '省市行政区划表名称
    Public PQTblName As String = "省行政查询表"
    Public CQTblName As String = "县市行政查询表"
    
	
	
	'备忘录窗口的变量
	Public CurrentMemoNode As Foxtable.WinForm.TreeNode '当前选中的备忘录组织机构节点
    Public CurrentMemoNodeType As String
    Public CurrentMemoNodeID As Integer
    Public MemoOperateFlag As OperateRec = OperateRec.None_Record
    Public CurrentMemoNodeIDSet As New List(Of Integer) '保存当前选中的所有组织机构ID，用于查询通讯录记录过滤
    Public MemoTabIndex As Integer = 1
    
    Public MemoTextFontName As String = "宋体"
    Public MemoTextFontSize As Single = 9
    ''' <summary>
    ''' The memo style is kept as an Integer while the user text style uses FontStyle; 0 is the
    ''' value of FontStyle.Regular, so both start as regular text.
    ''' </summary>
    Public MemoTextFontStyle As Integer = 0
    Public UserTextFontName As String = "宋体"
    Public UserTextFontSize As Single = 9
    Public UserTextFontStyle As FontStyle = FontStyle.Regular
    
    Public ProcMemoNode As Foxtable.WinForm.TreeNode '保留原来处理的节点，恢复时要用到
    Public ProcMemoNodeType As String
    Public ProcMemoNodeID As Integer
    
    Public ProcFinanceType As Integer '0-未处理,1-收入,2-支出,3-转账
    Public FNavBarIndex As Integer = -1  '保存当前选中的导航栏的索引
    Public ProcDayBookType As Integer '0-未处理,1-日记本类型,2-记事本类型,3-备忘录类型
    Public ProcCountType As Integer '0-未处理,1-工作计划,2-工作总结
    
    '其他共用的窗口变量
    Public SaveExportYear As Integer
    Public SaveExportMonth As Integer


    '设置托盘图标
    Public NotifyIcon As New System.Windows.Forms.NotifyIcon    '用于定义图标
    Public NotifyContextMenu As New System.Windows.Forms.ContextMenuStrip    '用于定义图标关联的右键快捷方式

	'--------------------------------------------------------------
	' 中西文转拼音代码
	' 功能：将汉字、英文（含大小写、特殊字符），转化为对应的全拼
	' Initial为True时，返回拼音首字母
	' 注意：没有进行内存优化，适合小数据处理，大数据处理，请勿直接使用！
	'--------------------------------------------------------------
	Public Function GetPY(ByVal Val As String,Optional ByVal Initial As Boolean = False) As String
	    ' Without Initial, each Chinese character becomes its pinyin and every other character is
	    ' copied as is.
	    Dim outstr As String = ""
	    Dim TempStr As String
	    ' Initials are handled entirely by GetPY2, which works character by character.
	    If Initial = True Then
	        GetPY=GetPY2(Val)
	        Exit Function
	    End If
	    For Each k As Char in Val
	       ' Under a double-byte system code page Asc returns a negative value for a double-byte
	       ' letter, which is how Chinese characters are picked out here.
	       If Char.IsLetter(k) AndAlso Asc(k) <0 Then '双字节字符
	            
	            ' A space goes before each converted character whenever anything is already in the
	            ' output, so 'a' followed by a Chinese character gives 'a', a space, then its
	            ' pinyin; Latin characters that follow are appended with no space.
	            If outstr >"" Then outstr = outstr & " "
	            TempStr = Foxtable.chs2py.convert(k)
	            ' If chs2py gives an empty result, the original character is kept.
	            If TempStr > "" Then
	                outstr &= TempStr
	            Else
	               outstr &= k
	            End If
	        Else
	           outstr &= k
	        End If
	    Next
	    Return outstr
	End Function 
	
	'--------------------------------------------------------------
	' 中文、英文转拼音首字母
	' 注意：没有进行内存优化，适合小数据处理，大数据处理，请勿直接使用！
	'--------------------------------------------------------------
	Public Function GetPY2(ByVal strWords As String) As String
	    ' Each character is mapped on its own by GetGbkX, which returns one character, so the
	    ' output is as long as the input.
	    Dim strPY As String = ""
	    Dim i As Integer
	    Dim tmpWord As String = ""
	    For i = 0 To strWords.Length - 1
	        tmpWord = strWords.Substring(i,1)
	        strPY &= GetGbkX(tmpWord)
	    Next
	    GetPY2 = strPY
	End Function
	
	''' <summary>
	''' Picks an initial by comparing the character against a rising list of boundary characters
	''' with String.CompareTo, which follows the current culture's sort order; the first boundary
	''' the character sorts below decides the letter. Characters below the first boundary, or at or
	''' above the last, come back unchanged, and I, U and V are never produced.
	''' </summary>
	Private Function GetGbkX(ByVal str As String) As String
	 If (str.CompareTo("吖") < 0) Then
	  GetGbkX = (str)
	 ElseIf (str.CompareTo("八") < 0) Then
	  GetGbkX = ("A")
	 ElseIf (str.CompareTo("嚓") < 0) Then
	  GetGbkX = ("B")
	 ElseIf (str.CompareTo("咑") < 0) Then
	  GetGbkX = ("C")
	 ElseIf (str.CompareTo("妸") < 0) Then
	  GetGbkX = ("D")
	 ElseIf (str.CompareTo("发") < 0) Then
	  GetGbkX = ("E")
	 ElseIf (str.CompareTo("旮") < 0) Then
	  GetGbkX = ("F")
	 ElseIf (str.CompareTo("铪") < 0) Then
	  GetGbkX = ("G")
	 ElseIf (str.CompareTo("讥") < 0) Then
	  GetGbkX = ("H")
	 ElseIf (str.CompareTo("咔") < 0) Then
	  GetGbkX = ("J")
	 ElseIf (str.CompareTo("垃") < 0) Then
	  GetGbkX = ("K")
	 ElseIf (str.CompareTo("嘸") < 0) Then
	  GetGbkX = ("L")
	 ElseIf (str.CompareTo("拏") < 0) Then
	  GetGbkX = ("M")
	 ElseIf (str.CompareTo("噢") < 0) Then
	  GetGbkX = ("N")
	 ElseIf (str.CompareTo("妑") < 0) Then
	  GetGbkX = ("O")
	 ElseIf (str.CompareTo("七") < 0) Then
	  GetGbkX = ("P")
	 ElseIf (str.CompareTo("亽") < 0) Then
	  GetGbkX = ("Q")
	 ElseIf (str.CompareTo("仨") < 0) Then
	  GetGbkX = ("R")
	 ElseIf (str.CompareTo("他") < 0) Then
	  GetGbkX = ("S")
	 ElseIf (str.CompareTo("哇") < 0) Then
	  GetGbkX = ("T")
	 ElseIf (str.CompareTo("夕") < 0) Then
	  GetGbkX = ("W")
	 ElseIf (str.CompareTo("丫") < 0) Then
	  GetGbkX = ("X")
	 ElseIf (str.CompareTo("帀") < 0) Then
	  GetGbkX = ("Y")
	 ElseIf (str.CompareTo("咗") < 0) Then
	  GetGbkX = ("Z")
	 Else
	  GetGbkX = (str)
	 End If

	End Function 
	''' <summary>
	''' Builds continued-fraction convergents of V: each pass takes the whole part a, keeps the
	''' remainder, and updates p = a*p0 + p1 and q = a*q0 + q1. It stops after 31 passes, when the
	''' remainder drops below lMaxerr, or when p/q is within Precision of V. Example 0.75: passes
	''' give 0/1 and 1/1, then the remainder inverts to about 3, giving 3/4 with almost no
	''' remainder, so "3/4" is returned.
	''' </summary>
	Public Function Fract(ByVal V As Double, Optional ByVal Precision As Double = 0.001) As String
	'连分数的最大层数，误差下限，及剩余数值 
	    Dim lMax As Long = 30, lMaxerr As Double = 0.000001, vrem As Double 
	    Dim a As Long, p As Long, q As Long, p0 As Long = 1 
	    Dim q0 As Long = 0, p1 As Long = 0, q1 As Long = 1, i As Long 

	    '将原始数值赋值给变量 
	    vrem = V 
	    For i = 0 To lMax 
	        a = Floor(vrem) 
	        vrem = vrem - a 
	        p = a * p0 + p1 
	        q = a * q0 + q1 
	        p1 = p0 
	        q1 = q0 
	        p0 = p 
	        q0 = q 
	        ' A remainder near zero means the fraction is already exact, and leaving here keeps
	        ' the reciprocal below from dividing by zero.
	        If vrem < lMaxerr Then Exit For 
	        If System.Math.Abs(V - p / q) < Precision Then Exit For 
	        vrem = 1 / vrem 
	    Next 
	    Return p.ToString() & "/" & q.ToString() 
	End Function
	
	''' <summary>
	''' Mid is 1-based. Characters 7-12 hold a yyMMdd date in a 15-digit number, and characters 7-14
	''' hold yyyyMMdd in an 18-digit one. Parsing follows the current culture. Any other length or
	''' an invalid date leaves dtBirth at DateTime.MinValue, which is returned.
	''' </summary>
	Public Function ReadBirthDay(ByVal strNo As String) As DateTime
	        Dim dtBirth As DateTime
	        Dim strDate(4) As String
	        Dim strDate2(4) As String       '//年月日字符串数组
	        If Len(strNo) = 15 Then         '//检查身份证号码是否为15位
	            strDate(0) = Mid(strNo, 7, 2)
	            strDate(1) = "-"
	            strDate(2) = Mid(strNo, 9, 2)
	            strDate(3) = "-"
	            strDate(4) = Mid(strNo, 11, 2)
	            ' IsDate runs first so that DateTime.Parse is only reached with a date it can
	            ' parse, not one such as month 13.
	            If IsDate(String.Concat(strDate)) Then      '//检查日期是否正确
	                strDate2(0) = Mid(strNo, 7, 2)
	                strDate2(1) = "-"
	                strDate2(2) = Mid(strNo, 9, 2)
	                strDate2(3) = "-"
	                strDate2(4) = Mid(strNo, 11, 2)
	                dtBirth = DateTime.Parse(String.Concat(strDate2))        '//分割身份证得到生日
	            End If
	        ElseIf Len(strNo) = 18 Then     '// 检查身份证号码是否为18位
	            strDate2(0) = Mid(strNo, 7, 4)
	            strDate2(1) = "-"
	            strDate2(2) = Mid(strNo, 11, 2)
	            strDate2(3) = "-"
	            strDate2(4) = Mid(strNo, 13, 2)
	            If IsDate(String.Concat(strDate2)) Then
	                strDate(0) = Mid(strNo, 7, 4)   '//年
	                strDate(1) = "-"                    '//征号
	                strDate(2) = Mid(strNo, 11, 2)      '//月
	                strDate(3) = "-"                    '//征号
	                strDate(4) = Mid(strNo, 13, 2)      '//日
	                dtBirth = DateTime.Parse(String.Concat(strDate))      '//分割身份证得到生日
	            End If
	        End If
	        ' Pushes a future date back a century, so a parsed 2045-06-01 becomes 1945-06-01;
	        ' DateTime.MinValue from an unparsed number is never later than today and is left
	        ' alone.
	        If dtBirth > DateTime.Today Then
	            dtBirth = dtBirth.AddYears(-100)
	        End If
	        ReadBirthDay=dtBirth            '//返回生日
	        
	End Function
	
	'检验身份证号码是否有效
    Public Function ValidPIN(Pin As String) As Boolean
        ' Only the length and the check character are tested. Each of the first 17 characters is
        ' read with CInt, multiplied by its weight in Cof and summed, and the sum mod 11 indexes
        ' P. Example: remainder 0 expects '1', remainder 2 expects 'X', and remainder 10 expects
        ' '2'.
        Dim I As Integer,iTemp As Integer
        Dim Cof(16) As Integer
        Cof(0) = 7
        Cof(1) = 9
        Cof(2) = 10
        Cof(3) = 5
        Cof(4) = 8
        Cof(5) = 4
        Cof(6) = 2
        Cof(7) = 1
        Cof(8) = 6
        Cof(9) = 3
        Cof(10) = 7
        Cof(11) = 9
        Cof(12) = 10
        Cof(13) = 5
        Cof(14) = 8
        Cof(15) = 4
        Cof(16) = 2
        Dim P As String = "10X98765432"
        If Pin.Length <> 18 Then Return False
        For I = 0 To 16
            Dim cc As String = Pin.Chars(I)
            iTemp = iTemp + CInt(cc) * Cof(I)
        Next
        iTemp= iTemp mod 11
        If P.Chars(iTemp) = Pin.Chars(17) Then
          Return True
        Else
          Return False
        End If
    
   End Function 
   
    ''' <summary>
    ''' Sex comes from the last character of a 15-character number and the 17th character of an
    ''' 18-character one; odd gives 男 and even gives 女. This happens only when the embedded date
    ''' passes IsDate; any other input returns an empty string.
    ''' </summary>
    Public Function ReadSex(byVal strNo as string) as string
        Dim strDate(4) as string    '//年月日字符串数组
        If Len(strNo) = 15 then     '//检查身份证号码是否为15位
            strDate(0) = Mid(strNo, 7, 2)
            strDate(1) = "-"
            strDate(2) = Mid(strNo, 9, 2)
            strDate(3) = "-"
            strDate(4) = Mid(strNo, 11, 2)
            if IsDate(String.Concat(strDate)) then          '//检查日期是否正确
                ReadSex = IIf(Integer.Parse(Right(strNo,1)) mod 2 = 0,"女","男").ToString()       '//返回性别。
                Exit function
            End If
        elseif Len(strNo) = 18 then         '// 检查身份证号码是否为18位
            strDate(0) = Mid(strNo, 7, 4)   '//年
            strDate(1) = "-"                    '//征号
            strDate(2) = Mid(strNo, 11, 2)      '//月
            strDate(3) = "-"                    '//征号
            strDate(4) = Mid(strNo, 13, 2)      '//日
            if IsDate(String.Concat(strDate)) then      '//检查日期是否正确
                ReadSex = IIf(Integer.Parse(Mid(strNo,17,1)) mod 2 = 0,"女","男").ToString()       '//返回性别。
                Exit function
            End If
        End If
        ReadSex = ""       '//返回空，失败
	  		            		    
	End Function 
	
'---------------------------------------------------------------------------
' 日期、数字转换为中文大小写
' 注意：没有进行内存优化，适合小数据处理，大数据处理，请勿直接使用！
'---------------------------------------------------------------------------
' 调用方法：
'  CUDate(Date or Now) 将日期直接转换为中文大写
'  CLDate(Date or Now) 将日期直接转换为中文小写
'  CCDate(Date or Now) 将日期转换为中文大写，月、日不足十时前面补“零”
'  Dim S = CCNumber("11111") 将数字“11111”转换为中文大写“壹万壹仟壹佰壹拾壹”
'---------------------------------------------------------------------------

	
	Public Function CUDate(dt As DateTime) As String
	    ' CUDate and CLDate both call CDateVal and differ only in the digit table passed in, whose
	    ' index 10 holds the character for ten.
	    Return CDateVal(dt,"零壹贰叁肆伍陆柒捌玖拾")
	End Function
	
	Public Function CLDate(dt As DateTime) As String
	Return CDateVal(dt,"○一二三四五六七八九十")
	End Function
	
	
	''' <summary>
	''' Unlike CDateVal, pads a month or day below ten with 零 and writes each ten as 壹拾 or a digit
	''' plus 拾. Example: 2023-03-20 gives 贰零贰叁年零叁月贰拾日, and the 10th of a month gives 壹拾日.
	''' </summary>
	Public  Function CCDate(dt As DateTime)
	    '定义字符数组
	    Dim Numbers As String = "零壹贰叁肆伍陆柒捌玖拾"
	    Dim Txt1 As String
	    Dim Txt2,txt3,txt4 As String		    '定义字符型变量
	    '定义整型变量
	    Dim Val1 As Integer
	    Dim Val2 As Integer
	    
	    Val1=dt.Year
	    Val2=dt.Month
	    Dim Val3 As integer  =dt.Day
	   
	        
	        Txt1 = Val1.ToString()
	        Txt2 = ""
	        Dim i As Integer
	        txt3=""
	        For i = 0 To  Txt1.Length-1
	            txt3 = txt3 & Numbers(Integer.Parse(Txt1.Chars(i)))
	        Next i

	        If Val2 < 10 Then
	            Txt2 = "零" & Numbers(Val2)
	        ElseIf Val2 = 10 Then
	            Txt2 = "壹拾"
	        Else
	            Txt2 = "壹拾" & Numbers(Val2 Mod 10)
	        End If
	        If Val3 < 10 Then
	            txt4 = "零" & Numbers(Val3)
	        ElseIf Val3 < 10 Then
	            txt4 = "零" & Numbers(10)
	        Else
	            ' Mid is 1-based, so position Val3 \ 10 + 1 picks the tens digit's character; for
	            ' day 25 that is position 3, 贰, and the ones digit adds 伍, giving 贰拾伍.
	            txt4 = Mid(Numbers, Val3  \  10 + 1, 1) & "拾"
	            If Val3 Mod 10 > 0 Then txt4 = txt4 & Mid(Numbers, (Val3 MOD 10) + 1, 1)
	       End If
	        CCDate = txt3 & "年" & Txt2 & "月" & txt4 & "日"
	   
	End Function
	
	''' <summary>
	''' Year digits are spelled one by one with no units, while the month and day use counting words
	''' built from the table's ten character. Example with CLDate's table: 2023-12-25 gives
	''' 二○二三年十二月二十五日; day 10 gives 十 and day 20 gives 二十.
	''' </summary>
	Private Function CDateVal(dt as DateTime,Numbers As String) As String
	    Dim Txt1 As String
	    Dim Txt2,txt3,txt4 As String
	    Dim Val1,Val2,Val3 As Integer		    
	     
	        Val1=dt.Year
	        Val2=dt.Month
	        Val3=dt.Day
	        Txt1 = Val1.ToString
	        Txt2 = ""
	        Dim i As Integer
	        txt3=""
	        For i = 0 To Txt1.Length-1
	            txt3 = txt3 & Numbers(Integer.Parse(Txt1.Chars(i)))
	        Next i

	        If Val2 < 10 Then
	            Txt2 = Numbers(Val2)
	        ElseIf Val2 = 10 Then
	            Txt2 = Numbers(10)
	        Else
	            Txt2 = Numbers(10) & Numbers(Val2 Mod 10)
	        End If
	        If Val3 < 10 Then
	            txt4 = Numbers(Val3)
	        Else
	           If (Val3  \  10 )= 1 Then 
	                txt4 = Numbers(10)
	            Else
	                txt4 = Numbers(Val3  \  10 ) & Numbers(10)
	            End If
	            If Val3 Mod 10 > 0 Then txt4 = txt4 & Numbers(Val3 Mod 10)
	        End If
	        CDateVal = txt3 & "年" & Txt2 & "月" & txt4 & "日"
	    
	End Function
	
	''' <summary>
	''' Returns one character of a number string. A non-negative Position counts integer digits up
	''' from the units digit (0), and a negative Position counts decimal places from the point (-1
	''' is the first). Example '123.4': 0 gives '3', 2 gives '1', 3 gives Symbol, 4 gives Nothing,
	''' -1 gives '4' and -2 gives '0'.
	''' </summary>
	Public Function GetDigit(Str As String, Position As Integer, Optional Symbol As Char = "￥"c) As Char

	' Symbol 可自定义，一般为 "0" 或 " " 或 "−" 等
		Dim arr(0) As Char
		arr(0) = "."
		Dim strArr() As String = Nothing
		If Str = "" Then Return Nothing   '如果为null时，前面的System.String没有定义StringSplitOptions.RemoveEmptyEntries，会报错
		strArr = Str.Split(arr)
		
		If strArr(0).Length > 0 And Position >= 0 Then
			' Reversing the integer part lets Position index directly from the units digit.
			strArr(0) = StrReverse(strArr(0))
			If strArr(0).Length > Position Then
				Return strArr(0).Chars(Position)
			ElseIf strArr(0).Length = Position Then
				' Only the slot just above the highest digit gets Symbol, so with the default the
				' ￥ sits right before the number.
				Return Symbol  '一般为"0"
			Else
				Return Nothing
			End If
		ElseIf strArr.Length > 1 And Position < 0 Then
			If strArr(1).Length >= Abs(Position) Then
				Return strArr(1).Chars(Abs(Position) -1)
			Else
				Return "0"
			End If
		ElseIf  Position < 0 Then
			Return "0"
		Else
			Return Nothing
		End If
		
	End Function
	
	''' <summary>
	''' Numeric input goes through CUNumber, and a whole value from 1 to 9 gets a leading 零, so '5'
	''' gives 零伍. CLng rounds a fractional string before that range test. Non-numeric input is
	''' returned unchanged.
	''' </summary>
	Public Function CCNumber(ByVal ValStr As String) As String
	Dim ResVal As String
	If IsNumeric(ValStr) then
	    Dim Tl As Long = CLng(ValStr)
	    ResVal = CUNumber(ValStr)
	    If Tl > 0 And Tl < 10 Then
	        ResVal="零" & ResVal
	    End If
	Else
	    ResVal =ValStr
	End If
	Return resVal
	End Function 
	
	
	'----------------------------------------------------------------
	' 转化为数字金额模式
	'----------------------------------------------------------------
	Public Function CUMoney(ByVal str As String) As String
	    ' Splits at the point and sends the integer part to CUNumber followed by 元; a missing or
	    ' all-zero decimal part adds 整 instead. Example: '12.5' gives 壹拾贰元伍角整 and '12.05' gives
	    ' 壹拾贰元零伍分.
	    If str Is Nothing Then Return Nothing
	    Dim arr(0) As Char
		arr(0) = "."
	    Dim strArr() As String = Nothing
	    strArr = str.Split(arr)
	    If strArr.Length = 1 OrElse Val(strArr(1)) = 0 Then
	        Return CUNumber(strArr(0)) & "元整"
	    Else
	        Dim ResVal As String
	        ResVal = CUNumber(strArr(0)) & "元"
	        ResVal &= ConvertXiaoShu(strArr(1))
	        Return ResVal
	    End If
	End Function
	
	''' <summary>
	''' The integer part is cut into four-digit groups from the right. Each group goes to
	''' ConvertThousand, and groups after the first get 万, 亿 or 兆 from Units. A 零 joins two groups
	''' when the higher one is zero or the lower one had leading zeros. Example 10005: the first
	''' group 0005 gives 伍 and the second gives 壹万, and because the lower group was short a 零 is
	''' added, giving 壹万零伍; 100000 gives 壹拾万.
	''' </summary>
	Public Function CUNumber(ByVal ValStr As String) As String
    '----------------------------------------------------------------
    ' 将数字转换为中文大写
    '----------------------------------------------------------------
        Dim XiaoShuVal As String
        Dim Val1 As Long
        Dim Code As String = ""
        Dim SubCode As String = ""
        Dim Val2 As String = ""
        Dim tmp As String = ""

        XiaoShuVal = ""
        Dim Units As String = "万亿兆"
        
        ' A trailing point is trimmed, so '12.' is treated as the whole number 12.
        ValStr = ValStr.TrimEnd(".")
        '检查是否为数字
        If Not IsNumeric(ValStr) Then
            Return ""
        Else
        		If Val(ValStr) = 0 Then
        			Return "零"
        		End If
            ' Val reads the leading number, and Floor keeps only its whole part for the group
            ' loop.
            Val1 = Math.Floor(Val(ValStr))
            If ValStr.IndexOf(".") >= 0 Then
                XiaoShuVal = ValStr.Substring(ValStr.IndexOf("."c)+1)
            End If
            '转化整数部分
            If Val1 > 0 Then
                If (Val1 = 0) Then
                    Return "零"
                End If
                ValStr = Val1.ToString
                For I As Integer = 1 To 4
                    SubCode = VB.Right(ValStr, 4)
                    ' Long.Parse drops the group's leading zeros, so Code holds fewer than four
                    ' characters when the group had any, and the next group uses that length to
                    ' decide whether to add 零.
                    Val1 = Long.Parse(SubCode)
                    SubCode = Val1.ToString
                    Select Case I
                        Case 1
                            Val2 = ConvertThousand(SubCode)
                        Case Else
                            ' Units(I-2) maps group 2 to 万, group 3 to 亿 and group 4 to 兆; an
                            ' all-zero group adds no text of its own.
                            If Val1 > 0 Then tmp = ConvertThousand(SubCode) & Units(I-2) Else tmp = ""
                            If Val2 > "" Then
                                ' Example 12000: the lower group 2000 has four digits and the
                                ' upper group 1 does not end in 0, so no 零 is added and the result
                                ' is 壹万贰仟; 102000 ends its upper group in 0 and gives 壹拾万零贰仟.
                                If Not (Val1 = 0 OrElse Code.Length < 4) Then
                                    If SubCode.EndsWith("0") Then
                                        Val2 = tmp & "零" & Val2
                                    Else
                                        Val2 = tmp & Val2
                                    End If
                                Else
                                    Val2 = tmp & "零" & Val2

                                End If
                            Else
                                Val2 = tmp
                            End If
                    End Select

                    Code = SubCode
                    ' The loop runs at most four times, once per group, and stops early when no
                    ' digits remain.
                    If ValStr.Length <= 4 Then Exit For
                    ValStr = ValStr.Substring(0, ValStr.Length - 4)

                Next I
                ' Two passes collapse the runs of 零 left by neighbouring empty groups.
                Val2=val2.Replace("零零","零")
                Val2=val2.Replace("零零","零")

            End If

            '转化小数部分
            If XiaoShuVal > "" Then
                If Val2 = "" Then
                    Val2 = "零点"
                Else
                    Val2 &= "点"
                End If
                Dim LPos As Integer
                ' LPos counts the leading zeros of the decimal part; for '05' it is 1, so 3.05
                ' becomes 叁点零伍.
                LPos = XiaoShuVal.Length - XiaoShuVal.TrimStart("0").Length
                If LPos > 0 Then
                    Val2 &= "零".PadLeft(LPos,"零")
                End If
                ' After its leading zeros the decimal part must fit an Integer, or CInt throws.
                ' Trailing zeros are kept, so ".50" gives 点伍零; all zeros are already written.
                If LPos < XiaoShuVal.Length Then Val2 &= CUNUM(CInt(XiaoShuVal))
            End If
            Return Val2
        End If

    End Function
    
    ''' <summary>
    ''' Non-numeric input returns Nothing; each digit 0 to 9 maps to its formal character.
    ''' </summary>
    Public Function CUDigit(ByVal x As Char) As String
    '************************************************************
    ' 将阿拉伯数字转换为中文大写数字
    '************************************************************
        If Not IsNumeric(x) Then
            Return Nothing
        End If
        Dim Val1 As String = ""

        Select Case x
            Case "1"
                Val1 = "壹"
            Case "2"
                Val1 = "贰"
            Case "3"
                Val1 = "叁"
            Case "4"
                Val1 = "肆"
            Case "5"
                Val1 = "伍"
            Case "6"
                Val1 = "陆"
            Case "7"
                Val1 = "柒"
            Case "8"
                Val1 = "捌"
            Case "9"
                Val1 = "玖"
            Case "0"
                Val1 = "零"
        End Select

        Return Val1

    End Function

    
	''' <summary>
	''' Works on the reversed group, so index 0 is the units digit. A zero in the tens or hundreds
	''' place adds 零 only when a lower digit has already produced text, and the thousands digit is
	''' always written, which is why CUNumber strips leading zeros first. Example: '1020' gives
	''' 壹仟零贰拾, and '1001' gives 壹仟零壹 after the 零零 replace.
	''' </summary>
	Private Function ConvertThousand(ByVal StrVal As String) As String
		StrVal=StrReverse(StrVal)
      Dim Max As Integer
      Dim c As Char
      Max = StrVal.Length
      Dim ResStr As String = ""
      For I As Integer = 0 To Max - 1
          c = StrVal.Chars(I)
          Select Case I
              Case 0
                  If Val(c) > 0 Then
                      ResStr = CUDigit(StrVal.Chars(I))
                  End If
              Case 1
                  If Val(c) > 0 Then
                      ResStr = CUDigit(StrVal.Chars(I)) & "拾" & ResStr
                  ElseIf ResStr > ""
                      ResStr = "零" & ResStr
                  End If
              Case 2
                  If Val(c) > 0 Then
                      ResStr = CUDigit(StrVal.Chars(I)) & "佰" & ResStr
                  ElseIf ResStr > ""
                      ResStr = "零" & ResStr
                  End If
              Case 3
                  ResStr = CUDigit(StrVal.Chars(I)) & "仟" & ResStr
          End Select
          ResStr = ResStr.Replace("零零", "零")
		Next I
        Return ResStr
        
	End Function
	
	''' <summary>
	''' Only the first two decimal digits are read, as 角 and 分, and a single digit adds 整. Dropping
	''' 零分 and turning 零角 into 零 makes '50' give 伍角 and '05' give 零伍分.
	''' </summary>
	Private Function ConvertXiaoShu(ByVal str As String) As String
    '****************************************************
    ' 处理小数部分, 
    '****************************************************
        Dim Val1 As String
        Dim Max As Integer
        Max = str.Length
        If Max = 1 Then
            Val1 = CUDigit(str.Chars(0)) & "角整"
            Return Val1
        End If
        Val1 = CUDigit(str.Chars(0)) & "角"
        Val1 &= CUDigit(str.Chars(1)) & "分"
        '去除"零角零分"
        Val1 = Val1.Replace("零分", "")
        Val1 = Val1.Replace("零角", "零")
        Return Val1
    End Function
	
	''' <summary>
	''' Cuts the normalized number into three-digit groups from the right and puts each group's
	''' words before the scale for its position, so 1234567 gives 'One Million Two Hundred And
	''' Thirty Four Thousand Five Hundred And Sixty Seven'. Place 1 adds no scale word because
	''' scales(1) is never set. Zero, or a string that is not a whole number, returns an empty
	''' string.
	''' </summary>
	Public Function EUNumber(ByVal MyNumber As String) As String
    ' Converts a numeric value to words suitable for the portion of
    ' a check that writes out the dollar amount.

    ' Standard scales used in English-speaking countries
    
        Dim Place As Integer
        Dim TSLev As String
        Dim scales(9) As String
        Dim ResStr As String = ""

        scales(2) = " Thousand "
        scales(3) = " Million "
        scales(4) = " Billion "
        scales(5) = " Trillion "
    
        ' The length test runs on the raw string before trimming, so surrounding spaces count
        ' toward the limit of 16.
        If MyNumber.Length > 16 Then
            MessageBox.Show("EUNumber不能转换超过16个有效数字的整数！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return ""
        End If
        '检查数字合法性
        Dim strTmp As String
        Dim lngNum as Long = 0
        strTmp = MyNumber.Trim()
 		If Long.TryParse(strTmp,lngNum) Then
 			' Round-tripping through Long drops leading zeros and spaces before the groups are
 			' cut.
 			MyNumber = Long.Parse(MyNumber.Trim()).ToString()
    Else
        Return ""
    End If
    
    Place = 1

    Do While MyNumber <> ""
        TSLev = ConvertHundreds(VB.Right(MyNumber, 3))

        If TSLev <> "" Then ResStr = TSLev & scales(Place) & ResStr

        If VB.Len(MyNumber) > 3 Then
            MyNumber = VB.Left(MyNumber, VB.Len(MyNumber) - 3)
        Else
            MyNumber = ""
        End If

        Place = Place + 1
    Loop

    Return ResStr
    
   End Function

'----------------------------------------------------------------
' Converts a numeric value to words suitable for the portion of a
' check that writes out the dollar and cent amount.
'----------------------------------------------------------------
Public Function EUMoney(ByVal MyNumber As String) As String
    ' Cents come from the first two characters after the point, padded with '00', so '.5' reads as
    ' fifty cents and '1.01' gives 'One Dollar And One Cent'. The integer part goes through
    ' EUNumber. The singular word is used only when the spelled amount is exactly 'One'.
    Dim Dollars As String
    Dim Cents As String
    Dim DecimalPlace As Integer
    Dim Retval As String

    Retval = ""
    MyNumber = VB.Trim(MyNumber)

    ' 查找小数点位置
    DecimalPlace = InStr(MyNumber, ".", CompareMethod.Text)
 
    ' Convert cents and set MyNumber to dollar amount.
    If DecimalPlace > 0 Then

        '每一个DecimalPlace后面的2位组成字符串
        Cents = ConvertTens(VB.Left(VB.Mid(MyNumber, DecimalPlace + 1) & "00", 2))
        Retval = Cents
        ' 数字去掉小数点部分重新组成字符串
        MyNumber = VB.Trim(VB.Left(MyNumber, DecimalPlace - 1))

    End If

    Dollars = EUNumber(MyNumber)
    
    ' Append the "Dollars" string to amount.
    Select Case Dollars
        Case ""
            Dollars = ""
        Case "One"
            Dollars = "One Dollar"
        Case Else
            Dollars = Dollars & " Dollars"
    End Select
    

    ' Append the "Cents" string to amount.
    
    Select Case Retval
        Case ""
            Retval = ""
        Case "One"
            Retval = "One Cent"
        Case Else
            Retval = Retval & " Cents"
    End Select

    ' 结合美元数和美分数
	If Dollars > "" And Retval > "" Then
    
        EUMoney = Dollars & " And " & Retval
        
    Else
        EUMoney = Dollars & Retval
    End If

End Function

'----------------------------------------------------------------
' Converts a number from 100-999 into text
'----------------------------------------------------------------
Private Function ConvertHundreds(ByVal MyNumber As String) As String
    ' Take out leading zeroes.
    Dim Retval As String

    ' Zero gives an empty string. Otherwise the value is left-padded to three digits; a non-zero
    ' hundreds digit adds 'Hundred' and, when the last two digits are not both zero, 'And'; the
    ' rest goes to ConvertTens or ConvertDigit. Example: '105' gives 'One Hundred And Five' and
    ' '120' gives 'One Hundred And Twenty'.
    Retval = ""

    If VB.Val(MyNumber) = 0 Then
        ConvertHundreds = ""
        Exit Function
    End If

    MyNumber = VB.Right(("000" & MyNumber), 3)

    ' Do we have a "hundreds" place digit to convert?
    If VB.Left(MyNumber, 1) <> "0" Then
        Retval = ConvertDigit(VB.Left(MyNumber, 1)) & " Hundred "
        If VB.Mid(MyNumber, 2) <> "00" Then Retval = Retval & "And "
    End If

    ' Do we have a "tens" place digit to convert?
    If VB.Mid(MyNumber, 2, 1) <> "0" Then
        Retval = Retval & ConvertTens(VB.Mid(MyNumber, 2))
    Else
        ' If not, then convert the "ones" place digit.
        Retval = Retval & ConvertDigit(VB.Mid(MyNumber, 3))
    End If

    ConvertHundreds = VB.Trim(Retval)

End Function

'----------------------------------------------------------------
' Converts a number from 10 to 99 into text.
'----------------------------------------------------------------
Private Function ConvertTens(ByVal MyTens As String) As String
    Dim Retval As String

    Retval = ""

    ' Is value between 10 and 19?
    If VB.Val(VB.Left(MyTens, 1)) = 1 Then
        Dim et As Double = VB.Val(MyTens)
        If et = 10 Then
            Retval = "Ten"
        ElseIf et = 11 Then
            Retval = "Eleven"
        ElseIf et = 12 Then
            Retval = "Twelve"
        ElseIf et = 13 Then
            Retval = "Thirteen"
        ElseIf et = 14 Then
            Retval = "Fourteen"
        ElseIf et = 15 Then
            Retval = "Fifteen"
        ElseIf et = 16 Then
            Retval = "Sixteen"
        ElseIf et = 17 Then
            Retval = "Seventeen"
        ElseIf et = 18 Then
            Retval = "Eighteen"
        ElseIf et = 19 Then
            Retval = "Nineteen"
        End If
    Else
        ' ... otherwise it's between 20 and 99.
        Dim et As Double = VB.Val(VB.Left(MyTens, 1))
        If et = 2 Then
            Retval = "Twenty "
        ElseIf et = 3 Then
            Retval = "Thirty "
        ElseIf et = 4 Then
            Retval = "Forty "
        ElseIf et = 5 Then
            Retval = "Fifty "
        ElseIf et = 6 Then
            Retval = "Sixty "
        ElseIf et = 7 Then
            Retval = "Seventy "
        ElseIf et = 8 Then
            Retval = "Eighty "
        ElseIf et = 9 Then
            Retval = "Ninety "
        End If

        ' Convert ones place digit.
        Retval = Retval & ConvertDigit(VB.Right(MyTens, 1))
    End If

    ConvertTens = Retval

End Function
'----------------------------------------------------------------
' Converts a number from 1 to 9 into text.
'----------------------------------------------------------------
Private Function ConvertDigit(ByVal MyDigit As String) As String
    ' Anything outside 1 to 9, including 0, gives an empty string.
    Dim et As Double = VB.Val(MyDigit)
    If et = 1 Then
        ConvertDigit = "One"
    ElseIf et = 2 Then
        ConvertDigit = "Two"
        ElseIf et = 3 Then
        ConvertDigit = "Three"
        ElseIf et = 4 Then
        ConvertDigit = "Four"
        ElseIf et = 5 Then
        ConvertDigit = "Five"
        ElseIf et = 6 Then
        ConvertDigit = "Six"
        ElseIf et = 7 Then
        ConvertDigit = "Seven"
        ElseIf et = 8 Then
        ConvertDigit = "Eight"
        ElseIf et = 9 Then
        ConvertDigit = "Nine"
    Else
        ConvertDigit = ""
    End If
End Function

	
	Public Function StrToWide(Val As String)As String
			' StrConv turns half-width characters into full-width here, and StrToNarrow does the
			' reverse.
			Return StrConv(Val,VbStrConv.Wide)
	End Function 
	
	Public Function StrToNarrow(Val As String)As String 
			Return StrConv(Val,VbStrConv.Narrow)
	End Function 
	
	Public Function StrToSimplified(Val as String)As String
			Return StrConv(val,VbStrConv.SimplifiedChinese)
	End Function
	
	Public Function StrToTraditional(Val As String)As String 
			Return StrConv(Val,VbStrConv.TraditionalChinese)
	End Function 
	
	Public Function StrToTitleCase(val as String)As String
	    ' ToTitleCase follows the current thread's culture and leaves words that are entirely
	    ' upper case unchanged.
	    Dim ti As TextInfo = Thread.CurrentThread.CurrentCulture.TextInfo
	    Return ti.ToTitleCase(val)
	End Function 
	
	Public Function DecToBin(Dec As Long)As String
    ' 十进制数转换为2进制数字符串的函数
    ' 输入：十进制数Dec
    ' 返回：二进制数的字符串
    '------------------------------------------------------------------
	Dim BinStr As String = ""

	' Each remainder is put in front before halving, so 6 gives 110; zero or a negative value
	' skips the loop and gives an empty string.
	Do While Dec > 0
			' 每次先保存余数
        BinStr = (Dec Mod 2) & BinStr
        '然后除2
        Dec \= 2
    Loop

    Return(BinStr)

End Function

Public Function DecToHex(Dec As Long) As string
    ' 使用系统函数，十进制数转换为16进制数字符串
    DecToHex = Hex(Dec)

End Function

Public Function DecToOct(Dec As long)As String
    ' 使用系统函数，十进制数转换为8进制数字符串
    DecToOct = Oct(Dec)

End Function

Public Function HexToDec(ByVal Val As String)As long
    ' 使用系统函数，由16进制数转换为10进制数
    HexToDec = Convert.ToInt64(Val,16)
End Function

Public Function OctToDec(ByVal Val As String) As Long
    ' 8进制数转换为10进制数
    OctToDec= Convert.ToInt64(Val, 8)
End Function

Public Function BinToDec(ByVal Val As String)As Long
    ' 2进制数转换为10进制数
    BinToDec = Convert.ToInt64(Val, 2)
End Function

    ''' <summary>
    ''' Spells each digit with no place units, so 105 gives 壹零伍; CUNumber uses this for decimal
    ''' digits.
    ''' </summary>
    Public Function CUNUM(ByVal val As Integer) As String
    	
    Dim Digits,ResStr As String
    
    Digits=val.ToString()
    ResStr=""
    Dim Numbers As String = "零壹贰叁肆伍陆柒捌玖拾"

    Dim c As Char
    Dim k As Integer 
    For Each c In Digits
        k = Integer.Parse(c)
        ResStr = ResStr & Numbers(k)
    Next
    Return ResStr

    End Function
    
    ''' <summary>
    ''' Same as CUNUM with the lower-case digit table, so 105 gives 一零五.
    ''' </summary>
    Public Function CLNUM(ByVal val As Integer) As String
    Dim Digits,ResStr As String
    
    Digits=val.ToString()
    ResStr=""
    Dim Numbers As String = "零一二三四五六七八九十"

    Dim c As Char
    Dim k As Integer 
    For Each c In Digits
        k = Integer.Parse(c)
        ResStr = ResStr & Numbers(k)
    Next
    Return ResStr 
    End Function
    '计算两个日期相隔的年数，月数，天数
    '日期比较
    Public Sub DateYMD(ByVal dt1 As DateTime, dt2 As DateTime, ByRef y As Integer, ByRef m As Integer, ByRef d As Integer)
        ' Orders the dates, takes the raw year and month differences, then steps back a year or a
        ' month whenever adding them to the earlier date overshoots the later one; the remaining
        ' days become d. Example 2020-01-31 to 2020-03-01: two months overshoot to 03-31, so m
        ' becomes 1, the anchor is 02-29, and d is 1.
        Dim dt As DateTime
        '确定dt2是大的那个
        If dt1 > dt2 Then
            dt = dt1
            dt1 = dt2
            dt2 = dt
        End If
        y = dt2.Year - dt1.Year
        m = dt2.Month - dt1.Month
        '确定年
        If dt1.AddMonths(y * 12) > dt2 Then
            y -= 1
            m += 12
        End If
        '确定月
        If dt1.AddMonths(y * 12 + m) > dt2 Then m -= 1
        '确定天
        dt = dt1.AddMonths(y * 12 + m)
        ' TotalDays includes the time of day, and CInt rounds it to the nearest whole day.
        d = CInt(dt2.Subtract(dt).TotalDays)
    End Sub

    '方案1
    Sub Method_1()

    End Sub

    '方案2
    Sub Method_2()

    End Sub
	
	'方案3
    Sub Method_3()

    End Sub
    
    ''' <summary>
    ''' Writes the edited memo text back to the current 备忘录 row. The list tab's box is used when tab
    ''' 0 is selected, otherwise the single memo panel's box. Text equal to the stored value only
    ''' refreshes 更新日期, and changed text is stored in 备忘录文本内容.
    ''' </summary>
    Public Sub HandleMemoText_Changed(sender As Object, e As EventArgs)
        If Forms("备忘录管理").Opened Then
            Dim tb As Foxtable.WinForm.TabControl = Forms("备忘录管理").Controls("备忘录页面")
            Dim cHost As RichTextBox
            If tb.SelectedIndex = 0 Then
                cHost = Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                cHost = Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            ' The focus test limits write-back to edits made in the box while it has focus, so
            ' text put into an unfocused box does not reach the row.
            If Not Tables("备忘录").Current Is Nothing And cHost.Focused Then
                If Tables("备忘录").Current("备忘录文本内容") = cHost.Text Then
                    Tables("备忘录").Current("更新日期") = Now
                Else
                    Tables("备忘录").Current("备忘录文本内容") = cHost.Text
                End If
                
                ' Clicking 按钮可用 runs that button's own Click code after each write.
                Dim btnApply As Foxtable.WinForm.Button = Forms("备忘录管理").Controls("按钮可用")
                btnApply.PerformClick()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The Enter and KeyUp handlers both rerun the Btn_字体样式 Click code, each time the box gains
    ''' focus or a key is released.
    ''' </summary>
    Public Sub HandleMemoText_Enter(sender As Object, e As EventArgs)
        If Forms("备忘录管理").Opened Then
            Dim btnFontStyle As Foxtable.WinForm.Button = Forms("备忘录管理").Controls("Btn_字体样式")
            btnFontStyle.PerformClick()
        End If
    End Sub

    Public Sub HandleMemoText_KeyUp(sender As Object, e As Windows.Forms.KeyEventArgs)
        If Forms("备忘录管理").Opened Then
            Dim btnFontStyle As Foxtable.WinForm.Button = Forms("备忘录管理").Controls("Btn_字体样式")
            btnFontStyle.PerformClick()
        End If

    End Sub

    Public Sub HandleMemoText_LinkClicked(sender As Object, e As LinkClickedEventArgs)
        Dim LinkStr As String = e.LinkText
        Dim proc As New Foxtable.Process
        ' A link that names its scheme (http:, https:, mailto: ...) opens as it is; a bare one gets http://.
        If LinkStr.IndexOf(":") > 0 Then
            proc.File = LinkStr
            proc.Start()
        Else
            If LinkStr.IndexOf(".")>0 Then
                proc.File = "http://"&LinkStr
                proc.Start()
            Else
                MessageBox.Show("超链接地址格式不对",AppName,MessageBoxButtons.OK,MessageBoxIcon.Information)
            End If
            
        End If
    End Sub

    ''' <summary>
    ''' Acts only on the right button, and only when a context menu named 文本框菜单 is registered; the
    ''' loop checks ContextMenus by name before its items are looked up.
    ''' </summary>
    Public Sub HandleMemoText_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim bHas As Boolean = False
            Dim oMenu As Foxtable.RibbonMenu.ContextMenu
            For Each oMenu In ContextMenus
                If oMenu.Name = "文本框菜单" Then
                    bHas = True
                    Exit For
                End If
            Next
            If Not bHas Then Exit Sub
            Dim mCopy As Foxtable.RibbonMenu.ContextCommand = ContextMenus("文本框菜单").Items("复制")
            Dim mPaste As Foxtable.RibbonMenu.ContextCommand = ContextMenus("文本框菜单").Items("粘贴")
            Dim mCut As Foxtable.RibbonMenu.ContextCommand = ContextMenus("文本框菜单").Items("剪切")
            Dim mUnDo As Foxtable.RibbonMenu.ContextCommand = ContextMenus("文本框菜单").Items("撤销")
            Dim tb As Foxtable.WinForm.TabControl = Forms("备忘录管理").Controls("备忘录页面")
            Dim cHost As RichTextBox
            If tb.SelectedIndex = 0 Then
                cHost = Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                cHost = Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If

            '设置菜单可用性
            If Clipboard.GetText() > "" Then
                mPaste.Enabled = True
            Else
                mPaste.Enabled = False
            End If
            If cHost.SelectionLength > 0 Then  
                mCopy.Enabled = True
                mCut.Enabled = True
            Else
                mCopy.Enabled = False
                mCut.Enabled = False
            End If
            If cHost.CanUndo Then
                mUnDo.Enabled = True
            Else
                mUnDo.Enabled = False
            End If
            '显示右键菜单
            If tb.SelectedIndex = 0  Then
                ' The menu is shown on the container of the box chosen above, at the mouse
                ' position taken from the event.
                ContextMenus("文本框菜单").Show(Forms("备忘录管理").Controls("SplitWinMemo").Panel1, e.X, e.Y)
            Else
                ContextMenus("文本框菜单").Show(Forms("备忘录管理").Controls("PanelMemo"), e.X, e.Y)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets up the tray icon, hidden at first, with an Open, About and Exit menu whose captions
    ''' NotifyMenu_Click matches on. It also hooks the main form's Resize so that minimizing hides
    ''' the form and shows the icon. Each call adds three more menu items and another handler to
    ''' each event, so a second call would duplicate them.
    ''' </summary>
    Public Sub InitNotifyIcon()
        NotifyIcon.BalloonTipText = "奕新精英商务助理软件"    '定义提示
        NotifyIcon.BalloonTipTitle = "奕新精英商务助理"  '定义提示标题
        NotifyIcon.Text = "奕新精英商务助理"                '定义鼠标停放在图标上的提示文字
        NotifyIcon.Icon = New Icon(ProjectPath + "Images\ECSPBA.ico")    '定义图标
        NotifyIcon.Visible = False  '定义是否启动时就显示图标，这里定义为不显示
        AddHandler NotifyIcon.DoubleClick, AddressOf NotifyIcon_DoubleClick     '定义双击图标打开程序进程
        '定义右键菜单
        Dim NotifyMenuOpen As New ToolStripMenuItem("打开", GetImage(ProjectPath & "\Images\Open_16.png"))
        Dim NotifyMenuAbout As New ToolStripMenuItem("关于", GetImage(ProjectPath & "\Images\Menu_AboutUs_32.png"))
        Dim NotifyMenuExit As New ToolStripMenuItem("退出", GetImage(ProjectPath & "\Images\BtnExit_16.png"))
        AddHandler NotifyMenuOpen.Click, AddressOf NotifyMenu_Click
        AddHandler NotifyMenuAbout.Click, AddressOf NotifyMenu_Click
        AddHandler NotifyMenuExit.Click, AddressOf NotifyMenu_Click
        NotifyContextMenu.Items.Add(NotifyMenuOpen)
        NotifyContextMenu.Items.Add(NotifyMenuAbout)
        NotifyContextMenu.Items.Add(NotifyMenuExit)
        NotifyIcon.ContextMenuStrip = NotifyContextMenu
        AddHandler BaseMainForm.Resize, AddressOf Basemainform_Resize
    End Sub

    ''' <summary>
    ''' Restores the main form maximized and hides the icon, reversing what Basemainform_Resize does
    ''' on minimize.
    ''' </summary>
    Private Sub NotifyIcon_DoubleClick(sender As Object, e As EventArgs)
        BaseMainForm.Visible = True
        BaseMainForm.WindowState = FormWindowState.Maximized
        NotifyIcon.Visible = False
    End Sub

    Public Sub NotifyMenu_Click(sender As Object, e As EventArgs)
        ' The choice is made late-bound on the clicked item's Text, so these cases must match the
        ' captions set in InitNotifyIcon.
        Select Case sender.Text
            Case "打开"

                If Forms("关于我们窗口").Opened Then
                    Forms("关于我们窗口").Close()

                End If
                BaseMainForm.Visible = True
                BaseMainForm.WindowState = FormWindowState.Maximized
                NotifyIcon.Visible = False
            Case "关于"
                If Not Forms("关于我们窗口").Opened Then
                    Forms("关于我们窗口").Open(Int32.MaxValue,Int32.MaxValue)
                End If
            Case "退出"

                If Forms("关于我们窗口").Opened Then
                    Forms("关于我们窗口").Close()

                End If
                ' The about window is closed first, then the project exits.
                Foxtable.Syscmd.Project.Exit()
        End Select
    End Sub

    Public Sub Basemainform_Resize(sender As Object, e As EventArgs)
        ' sender is read late-bound; only a change to minimized acts here, and restoring is left
        ' to the icon's double-click or the 打开 item.
        If sender.WindowState = FormWindowState.Minimized Then
            BaseMainForm.Visible = False
            NotifyIcon.Visible = True

        End If
    End Sub

End Module
