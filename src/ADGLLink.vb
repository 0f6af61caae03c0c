''' <summary>
''' Module fields keep their values between calls and are shared by every caller. mQuery and
''' mErrMessage hold the last statement built and its result.
''' </summary>
Module ADGLLink
    ''' <summary>
    ''' Each Sub rebuilds this string step by step with + and &amp; before every exec_sql call. The
    ''' error message boxes show it, so the text seen there is exactly the statement that was sent.
    ''' </summary>
    Dim mQuery As String
    ''' <summary>
    ''' Only GenrGLLink uses this counter, and each of its branches that numbers rows resets it
    ''' first (to 0 or 100). A value left by an earlier call therefore does not carry into the
    ''' numbering of a later voucher.
    ''' </summary>
    Dim mtranno As Integer = 0
    ''' <summary>
    ''' Holds the text returned by exec_sql. Every check treats it as a failure when it still has
    ''' characters after trimming, so an empty or whitespace-only return counts as success.
    ''' </summary>
    Dim mErrMessage As String

    ''' <summary>
    ''' Flags a voucher's rows in gltran and gltranlink with iscancel=1 without deleting or
    ''' rebuilding them. Stops at the first error, so if the gltran update fails, gltranlink is left
    ''' untouched.
    ''' </summary>
    Public Sub RemoveGLLink(m_brancode, m_vochtype, m_vochno)
        ' The branch code goes into SQL without quotes, so a non-numeric value is rejected with a
        ' message before any statement runs.
        If Not IsNumeric(m_brancode) Then
            ' CStr is applied to the caller's raw value so the box shows what was passed, even
            ' when it is Nothing or a non-string type.
            MsgBox("Invalid branch code - " & CStr(m_brancode))
            ' Leaving here happens before any statement is built, so an invalid branch code
            ' changes nothing in either table.
            Exit Sub
        End If
        ' The value is rewritten with the invariant culture so the number always uses '.' as
        ' decimal separator whatever the user's locale; "007" becomes "7".
        m_brancode = CDec(m_brancode).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' Single quotes are doubled because the value is placed inside '...' literals, so O'K
        ' becomes O''K. The branch tests below compare against this doubled value.
        m_vochtype = Replace(CStr(m_vochtype), "'", "''")
        ' The voucher number gets the same quote doubling as the type, because both are compared
        ' inside single-quoted SQL literals in every WHERE clause below.
        m_vochno = Replace(CStr(m_vochno), "'", "''")

        ' sYearTag is appended to each table name, so every statement here works on the table set
        ' it selects.
        mQuery = "update gltran" & sYearTag & " set iscancel=1 "
        ' The WHERE clause matches every row of the voucher whatever its current iscancel, so
        ' calling this twice flags the same rows again without error. brancode is compared as a
        ' bare number, so branch "007" matches rows stored as 7.
        mQuery = mQuery + "Where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
        ' exec_sql receives the same two connection values on every call in this module. Only its
        ' returned text is used, and it decides whether the sub continues.
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        ' Len of Trim means a message made only of spaces is treated the same as no message, so
        ' the sub goes on to the gltranlink update.
        If Len(Trim(mErrMessage)) <> 0 Then
            ' The failing statement is appended to the message so the user sees exactly what was
            ' run.
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If


        ' Same key as the gltran update, so both tables end up flagged for exactly the same
        ' brancode, vochtype and vochno.
        mQuery = "update gltranlink" & sYearTag & " set iscancel=1 "
        mQuery = mQuery + "Where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <> 0 Then
            ' At this point gltran has already been flagged and stays flagged, because nothing
            ' here reverses the first update.
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the gltranlink rows for one voucher from ictran, glmast or HRTran according to
    ''' vochtype. It flags old rows cancelled, inserts new ones, stamps summary remarks, then
    ''' deletes the flagged rows. Each database error is shown with the failing query and ends the
    ''' sub.
    ''' </summary>
    Public Sub GenrGLLink(m_brancode, m_vochtype, m_vochno)
        ' Each branch assigns this before use. It feeds the drremarks/crremarks literals of the
        ' consumption and HRPRL inserts and the drremarksm/crremarksm stamp. A type that matches
        ' no branch leaves it unset, and nothing reads it then.
        Dim m_remarksm As String

        ' Same validation as RemoveGLLink. A non-numeric branch code stops the rebuild before
        ' anything is flagged or deleted, so the existing link rows are left as they were.
        If Not IsNumeric(m_brancode) Then
            MsgBox("Invalid branch code - " & CStr(m_brancode))
            Exit Sub
        End If
        ' After this line m_brancode is a numeric string with no grouping and a '.' decimal point,
        ' so "12" and "012" both become 12 in every statement below.
        m_brancode = CDec(m_brancode).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' All the If/ElseIf tests below compare against this escaped value. Because the
        ' voucher-type codes they test contain no quotes, escaping does not change which branch is
        ' chosen.
        m_vochtype = Replace(CStr(m_vochtype), "'", "''")
        m_vochno = Replace(CStr(m_vochno), "'", "''")

        ' Every branch below tests mErrMessage before inserting. Reaching those tests means each
        ' earlier statement returned an empty message, since any failure exits.
        mErrMessage = ""
        ' Every link row for the voucher is flagged iscancel=1 before new rows are built, and the
        ' delete at the end removes exactly the flagged rows. New rows are inserted with iscancel
        ' 0, so they survive that delete. An insert that wrote 1 would be wiped in the same call.
        mQuery = "update gltran" & sYearTag & " set iscancel=1 "
        ' Flagging gltran here pairs with the gltran delete at the end. Together they clear every
        ' gltran row of the voucher, whether or not a link row is rebuilt for it.
        mQuery = mQuery + "Where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
        ' If this fails, nothing has yet been flagged in either table, so an error here leaves the
        ' voucher exactly as it was.
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            ' On failure the sub stops at once, and earlier statements are not undone here. A
            ' later successful call flags and deletes everything for the voucher again, including
            ' partial rows left by an interrupted run.
            Exit Sub
        End If


        ' Old link rows are flagged rather than deleted at once, so while the new inserts run both
        ' the old (iscancel 1) and new (iscancel 0) rows exist side by side. The final delete
        ' separates them by that flag.
        mQuery = "update gltranlink" & sYearTag & " set iscancel=1 "
        mQuery = mQuery + "Where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If

        ' On consumption vouchers, DSP and STO debit the item's consumption account and credit its
        ' purchase account. RET and STI post the same amounts the other way round.
        If m_vochtype = "DSP" Or m_vochtype = "RET" Or m_vochtype = "STO" Or m_vochtype = "STI" Then
            ' The trailing space is stored as part of the remark text in drremarks, crremarks and
            ' the summary-remark columns.
            m_remarksm = "TO RECORD CONSUMPTION "
            ' mtranno is advanced below for the single insert, but the row number written comes
            ' from the literal in the select, not from this counter.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                ' DSP and STO take the first insert with consumption as debit. RET and STI fall to
                ' the Else, where the two account columns are swapped.
                If m_vochtype = "DSP" Or m_vochtype = "STO" Then
                    mtranno = mtranno + 1
                    ' The column list and the select list line up by position, so any column added
                    ' here must be added at the same place in the select or values shift into the
                    ' wrong columns.
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                    ' tranno is the literal 1 on every row this insert writes, whatever mtranno
                    ' holds.
                    mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                    ' Each line's cost is made positive before summing, so signed lines add
                    ' instead of cancelling: costs 50 and -20 post 70, not 30. A NULL cost counts
                    ' as 0.
                    mQuery = mQuery + "d.conscode,d.purccode,abs(sum(abs(isnull(b.costamnt,0)))),abs(sum(abs(isnull(b.costamnt,0)))),'" & m_remarksm & "','" & m_remarksm & "',"
                    ' iscancel is written as 0 so the rows survive the delete of flagged rows at
                    ' the end of this sub.
                    mQuery = mQuery + "a.refno,a.pctrcode,0 "
                    ' Only ictran lines of this voucher feed the consumption row. The glmast join
                    ' supplies refno and pctrcode from the voucher header.
                    mQuery = mQuery + "From ictran" & sYearTag & " b "
                    ' All joins are left joins, so an ictran line with no matching glmast, icitems
                    ' or icitemctrl row is still posted. The columns taken from the missing table
                    ' (account codes, refno, pctrcode) come out NULL.
                    mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    ' icitems links each line to its control code, and icitemctrl maps that code
                    ' to the consumption and purchase accounts, so the accounts come from the
                    ' item's control record, not from the line.
                    mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    ' A NULL iscancel counts as live, and any value of 1 or more excludes the
                    ' line, so cancelled ictran lines add nothing to the sum.
                    mQuery = mQuery + "where (b.iscancel Is null Or b.iscancel<=0) "
                    mQuery = mQuery + "And b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                    ' Grouping by the account pair and header fields gives one row per distinct
                    ' conscode/purccode pair. For example, costs 40 and 60 under control X and 25
                    ' under control Y give two rows, 100 and 25, both with tranno 1.
                    mQuery = mQuery + "group by b.brancode,b.vochtype,b.vochno,b.vochdate,d.conscode,d.purccode,a.refno,a.pctrcode "
                    ' If the voucher has no live ictran lines, the select returns nothing and the
                    ' insert adds no rows, which exec_sql would not normally report as an error.
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                Else
                    ' RET and STI use the same grouping and the same tranno 1, differing only in
                    ' which account is debited.
                    mtranno = mtranno + 1
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                    mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                    ' Here purccode is debited and conscode credited, the mirror of the DSP/STO
                    ' insert, with the same magnitude rule on costamnt.
                    mQuery = mQuery & "d.purccode,d.conscode,abs(sum(abs(isnull(b.costamnt,0)))),abs(sum(abs(isnull(b.costamnt,0)))),'" & m_remarksm & "','" & m_remarksm & "',"
                    mQuery = mQuery + "a.refno,a.pctrcode,0 "
                    mQuery = mQuery + "From ictran" & sYearTag & " b "
                    mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    mQuery = mQuery + "where (b.iscancel Is null Or b.iscancel<=0) "
                    mQuery = mQuery + "And b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                    ' Grouping is identical to the DSP/STO insert, so each control-account pair
                    ' still produces one row.
                    mQuery = mQuery + "group by b.brancode,b.vochtype,b.vochno,b.vochdate,d.conscode,d.purccode,a.refno,a.pctrcode "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                End If
            End If

            ' Runs after the inserts so the rows just written receive the summary remark. It
            ' matches every row of the voucher regardless of iscancel.
            mQuery = "update gltranlink" & sYearTag & " set drremarksm='" & m_remarksm & "',crremarksm='" & m_remarksm & "' where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
            ' A failure here leaves the new rows inserted but without summary remarks, and the
            ' flagged old rows are not deleted in this call.
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If

        ElseIf m_vochtype = "ADJ" Then
            ' ADJ posts one grouped row per account pair with conscode debited and purccode
            ' credited, the same direction as DSP.
            m_remarksm = "TO RECORD ADJUSTMENT "
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' Unlike the consumption branch, the sum has no outer abs, but each line is still
                ' taken as its magnitude, so costs 30 and -10 post 40.
                mQuery = mQuery & "d.conscode,d.purccode,sum(abs(isnull(b.costamnt,0))),sum(abs(isnull(b.costamnt,0))),'" & m_remarksm & "','" & m_remarksm & "',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery + "where (b.iscancel Is null Or b.iscancel<=0) "
                mQuery = mQuery + "And b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                ' Grouping matches the consumption branch, so two items sharing a control record
                ' collapse into one adjustment row.
                mQuery = mQuery + "group by b.brancode,b.vochtype,b.vochno,b.vochdate,d.conscode,d.purccode,a.refno,a.pctrcode "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Stamps the ADJ summary remark on every link row of the voucher, including the
            ' still-flagged old rows, which are removed later anyway.
            mQuery = "update gltranlink" & sYearTag & " set drremarksm='" & m_remarksm & "',crremarksm='" & m_remarksm & "' where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If

        ElseIf m_vochtype = "IMP" Then
        ' Import vouchers post one-sided rows. Each debit row has an empty credit account and
        ' cramount 0, and each credit row the reverse. Item lines are those whose trantype is NULL
        ' or not 'ACCOUNTS'; 'ACCOUNTS' lines go only to the third insert. No
        ' drremarksm/crremarksm update follows in this branch.
        m_remarksm = "TO RECORD IMPORT PURCHASES "
        ' First of three IMP inserts. It writes the debit side of each item line.
        mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
        mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
        ' The debit and credit rows of the same item line share b.tranno.
        mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
        ' The debit side uses b.netamnt while the credit insert below uses b.amount, so the two
        ' rows of one item line carry equal amounts only when those two columns are equal.
        mQuery = mQuery + "d.purccode,'',isnull(b.netamnt,0),0,"
        ' isnull around itemdesc and prtyname stops a missing item or vendor from blanking the
        ' whole remark, so at worst the text reads 'Purchased Item:  Vendor: '.
        mQuery = mQuery + "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
        ' The debit row carries no credit remark, matching its empty credit account and zero
        ' credit amount.
        mQuery = mQuery + "'',"
        mQuery = mQuery + "a.refno,a.pctrcode,0 "
        mQuery = mQuery + "From ictran" & sYearTag & " b "
        mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
        mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
        mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
        ' No group by here, so each qualifying ictran line gives its own debit row carrying that
        ' line's tranno.
        mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and (b.trantype is null or b.trantype<>'ACCOUNTS') "
            ' Same voucher filter as every other statement, so only lines of this
            ' brancode/vochtype/vochno are read.
            mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If

        ' Second IMP insert. It writes the credit side of the same item lines the first insert
        ' debited.
        mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
        mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
        mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
        ' The header's corrcode is credited with b.amount, and the debit account and amount are
        ' left empty and 0.
        mQuery = mQuery + "'',a.corrcode,0,isnull(b.amount,0),"
        mQuery = mQuery + "'',"
        mQuery = mQuery + "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
        mQuery = mQuery + "a.refno,a.pctrcode,0 "
        mQuery = mQuery + "From ictran" & sYearTag & " b "
        mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
        mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
        mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
        ' Same line filter as the debit insert, so each item line gets exactly one debit row and
        ' one credit row.
        mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and (b.trantype is null or b.trantype<>'ACCOUNTS') "
        mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If

        ' Third IMP insert. It handles only 'ACCOUNTS' lines, which the first two inserts skipped.
        mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
        mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
        mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
        ' 'ACCOUNTS' lines credit the account stored on the line itself (b.acctcode), not a header
        ' or item-control account.
        mQuery = mQuery + "'',b.acctcode,0,isnull(b.amount,0),"
        ' No icitems join is made here, so the remark names only the vendor and has no item
        ' description.
        mQuery = mQuery + "'','Import Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
        mQuery = mQuery + "a.refno,a.pctrcode,0 "
        mQuery = mQuery + "From ictran" & sYearTag & " b "
        mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
        ' A NULL trantype fails the equality test, so NULL lines go only to the first two inserts
        ' and exactly the 'ACCOUNTS' lines come here. Each line is posted once either way.
        mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and b.trantype='ACCOUNTS' "
        mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If

        ElseIf m_vochtype = "PUR" Or m_vochtype = "PRT" Then
            m_remarksm = "TO RECORD PURCHASES "
            ' Inside this branch vochtype is PUR or PRT, because IMP is taken by the branch above.
            ' This path serves PUR and the Else serves PRT.
            If m_vochtype = "IMP" Or m_vochtype = "PUR" Then
                ' mErrMessage is empty on arrival here, so this insert always runs for PUR.
                If Len(Trim(mErrMessage)) <= 0 Then
                    ' PUR writes one balanced row per ictran line, with the same netamnt on both
                    ' the debit and credit sides.
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                    mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                    ' One row per ictran line, not summed: the item's purchase account is debited
                    ' and the header's corrcode credited with netamnt. PRT below swaps the two
                    ' accounts.
                    mQuery = mQuery + "d.purccode,a.corrcode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
                    ' The same text goes into both drremarks and crremarks, so each side of the
                    ' row describes the same item and vendor.
                    mQuery = mQuery + "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery + "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery + "a.refno,a.pctrcode,0 "
                    mQuery = mQuery + "From ictran" & sYearTag & " b "
                    mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    ' No trantype filter is applied here, so every live line of the voucher is
                    ' posted, including any marked 'ACCOUNTS'.
                    mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) "
                    mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                End If
            Else
                ' The PRT path. The row layout matches PUR except for the swapped accounts and the
                ' 'Returned' wording.
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                    mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                    ' The header's corrcode is debited and the item's purchase account credited,
                    ' reversing the PUR posting for the same netamnt.
                    mQuery = mQuery + "a.corrcode,d.purccode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
                    ' The remark says 'Purchased Returned Item' so returned lines can be told
                    ' apart from PUR rows in the link table.
                    mQuery = mQuery + "'Purchased Returned Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery + "'Purchased Returned Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery + "a.refno,a.pctrcode,0 "
                    mQuery = mQuery + "From ictran" & sYearTag & " b "
                    mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) "
                    ' Key filter for the PRT path, matching the PUR path so both read the same set
                    ' of ictran lines for the voucher.
                    mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                End If
            End If

            ' Runs for both PUR and PRT once their insert succeeds, stamping 'TO RECORD PURCHASES
            ' ' on every link row of the voucher.
            mQuery = "update gltranlink" & sYearTag & " set drremarksm='" & m_remarksm & "',crremarksm='" & m_remarksm & "' where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If

        ElseIf m_vochtype = "CSL" Or m_vochtype = "SLS" Then
            ' Both CSL and SLS share the whole posting set below: item sales, header charges,
            ' rounding, collections, commissions and COGS, ending with one remarks stamp.
            m_remarksm = "TO RECORD SALES "
            ' One row per ictran line: the header's corrcode is debited and the item's sales
            ' account credited with netamnt.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' Debit goes to the header's corrcode and credit to the item control's salecode,
                ' each for the line's netamnt, with NULL treated as 0.
                mQuery = mQuery + "a.corrcode,d.salecode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
                ' The sales remark labels the party 'Vendor:' and fills it from the header's
                ' prtyname, the same field purchases use.
                mQuery = mQuery + "'Sold Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "'Sold Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) "
                ' Sales lines are not filtered on netamnt, so a line with zero or NULL netamnt
                ' still gets a row with 0 on both sides.
                mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Header-level rows from glmast are numbered from 101 upward, apart from item rows,
            ' which copy b.tranno from ictran. The counter advances before each insert even when
            ' its filter selects nothing, so each charge keeps a fixed number: cartage 101,
            ' plumbing 102, card charges 103, positive rounding 104, negative rounding 105, cash
            ' 106, cheque 107, card collection 108, commission payable 109.
            mtranno = 100
            ' The counter becomes 101 before this insert, so the cartage row is tranno 101 whether
            ' or not the filter selects it.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                ' mtranno is concatenated as a number into the select list, so every row this
                ' insert writes gets the same fixed tranno.
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' The header's corrcode is debited and the cartage account credited with cartamnt.
                mQuery = mQuery + "a.corrcode,a.cartcode,isnull(a.cartamnt,0),isnull(a.cartamnt,0),"
                mQuery = mQuery + "'To Record Cartage Expenses',"
                mQuery = mQuery + "'To Record Cartage Expenses',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' Only a nonzero cartamnt writes a row. A negative amount passes this test and is
                ' posted negative on both sides, with no account swap.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cartamnt,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            If Len(Trim(mErrMessage)) <= 0 Then
                ' Advances to 102 for plumbing even if the cartage insert wrote nothing.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Debits corrcode and credits plumbcode with plumbchgs, using the same pattern as
                ' cartage.
                mQuery = mQuery + "a.corrcode,a.plumbcode,isnull(a.plumbchgs,0),isnull(a.plumbchgs,0),"
                mQuery = mQuery + "'To Record Plumbering Expenses',"
                mQuery = mQuery + "'To Record Plumbering Expenses',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' Zero or NULL plumbchgs is skipped, and the tranno 102 slot stays unused in that
                ' case.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.plumbchgs,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                ' Advances to 103 for card charges.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' cardcode and cardchgs belong to card charges. Card collections further down use
                ' the separate cardcd and collcard columns.
                mQuery = mQuery + "a.corrcode,a.cardcode,isnull(a.cardchgs,0),isnull(a.cardchgs,0),"
                mQuery = mQuery + "'To Record Card Expenses',"
                mQuery = mQuery + "'To Record Card Expenses',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' A voucher without card charges gets no row at tranno 103.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cardchgs,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Only one of this insert and the next can write a row. A positive adjamnt debits
            ' corrcode and credits adjcode. A negative one swaps the accounts and posts its
            ' magnitude, so -0.25 posts 0.25 debited to adjcode. Zero writes neither, though both
            ' tranno numbers are still used up.
            If Len(Trim(mErrMessage)) <= 0 Then
                ' Positive rounding takes tranno 104, whether or not the filter matches.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' isnull makes a NULL adjamnt 0, which then fails both the >0 test here and the <0
                ' test below, so no rounding row is written for it.
                mQuery = mQuery + "a.corrcode,a.adjcode,isnull(a.adjamnt,0),isnull(a.adjamnt,0),"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' Strictly greater than zero, so an adjamnt of exactly 0 is left for neither
                ' insert.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                ' Negative rounding takes tranno 105, even when the positive insert above already
                ' wrote 104.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                mQuery = mQuery + "a.adjcode,a.corrcode,abs(isnull(a.adjamnt,0)),abs(isnull(a.adjamnt,0)),"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' The strict <0 test keeps this insert apart from the >0 one, so one voucher never
                ' gets both rounding rows.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)<0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            ' Collections debit the tender account (cashcode, cheqcode, cardcd) and credit the
            ' header's corrcode. Each is skipped when its amount is zero.
            If Len(Trim(mErrMessage)) <= 0 Then
                ' Cash collection takes tranno 106.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Debits the cash account and credits corrcode with collcash, so collected cash
                ' offsets the debit the sales rows put on corrcode.
                mQuery = mQuery + "a.cashcode,a.corrcode,isnull(a.collcash,0),isnull(a.collcash,0),"
                mQuery = mQuery + "'To Record Cash Collection',"
                mQuery = mQuery + "'To Record Cash Collection',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' A voucher with no cash tender gets no row at tranno 106.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcash,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                ' Cheque collection takes tranno 107.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' The same posting as cash, but with cheqcode and collcheq.
                mQuery = mQuery + "a.cheqcode,a.corrcode,isnull(a.collcheq,0),isnull(a.collcheq,0),"
                mQuery = mQuery + "'To Record Cheque Collection',"
                mQuery = mQuery + "'To Record Cheque Collection',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcheq,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                ' Card collection takes tranno 108.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' cardcd is the collection account, kept separate from cardcode, which the
                ' card-charges insert credited.
                mQuery = mQuery + "a.cardcd,a.corrcode,isnull(a.collcard,0),isnull(a.collcard,0),"
                mQuery = mQuery + "'To Record Collection via Debit/Credit Card',"
                mQuery = mQuery + "'To Record Collection via Debit/Credit Card',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' A voucher paid with cash, cheque and card gets three collection rows, 106, 107
                ' and 108, each carrying its own amount.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcard,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            ' Item commission rows take b.tranno and do not advance mtranno. One ictran line can
            ' therefore yield a sales row, a commission row and a COGS row with the same tranno.
            ' Only lines with a nonzero commamnt are posted.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' Debits the item control's commcode and credits the header's spercode with the
                ' line's commamnt.
                mQuery = mQuery + "d.commcode,a.spercode,isnull(b.commamnt,0),isnull(b.commamnt,0),"
                mQuery = mQuery + "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                ' Lines without commission are filtered out, so there is no commission row for an
                ' item with zero or NULL commamnt.
                mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and isnull(b.commamnt,0)<>0 "
                mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                ' Commission payable takes tranno 109, after the item commission rows that did not
                ' move the counter.
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' The debit account is the fixed code '370003' rather than a glmast column; the
                ' sales return branch credits the same code.
                mQuery = mQuery + "'370003',a.commcode2,isnull(a.commamnt2,0),isnull(a.commamnt2,0),"
                mQuery = mQuery + "'To Record Commission Payable',"
                mQuery = mQuery + "'To Record Commission Payable',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' Only a nonzero commamnt2 on the header writes this row, so most vouchers without
                ' a second commission get nothing at tranno 109.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.commamnt2,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            ' COGS is posted per ictran line with the consumption account debited and the purchase
            ' account credited. The cost is made positive, so costamnt -12.5 posts 12.5. Lines
            ' whose cost is zero are skipped.
            If Len(Trim(mErrMessage)) <= 0 Then

                ' The COGS rows come last and reuse each line's b.tranno, so tranno alone does not
                ' identify one row for sales vouchers.
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' conscode is debited and purccode credited, the same account pair DSP uses for
                ' consumption.
                mQuery = mQuery + "d.conscode,d.purccode,abs(isnull(b.costamnt,0)),abs(isnull(b.costamnt,0)),"
                mQuery = mQuery + "'To Record COGS Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "'To Record COGS Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                ' Testing abs(...)<>0 selects the same lines as costamnt<>0. It only excludes
                ' lines whose cost is zero or NULL.
                mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and abs(isnull(b.costamnt,0))<>0 "
                mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Stamps 'TO RECORD SALES ' on every link row of the voucher, including the item,
            ' header, commission and COGS rows written above.
            mQuery = "update gltranlink" & sYearTag & " set drremarksm='" & m_remarksm & "',crremarksm='" & m_remarksm & "' where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If

        ElseIf m_vochtype = "SRT" Or m_vochtype = "CSR" Then
            ' Sales returns post the same rows as sales with debit and credit accounts swapped in
            ' every pair, and use the same tranno scheme.
            m_remarksm = "TO RECORD SALES RETURNS "

            ' mErrMessage is still empty here from the last successful update, so the return item
            ' insert runs.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' Credits corrcode and debits the item's salecode with netamnt, reversing the sale
                ' posting.
                mQuery = mQuery + "d.salecode,a.corrcode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
                ' The remark uses 'Sold Returned Item', which marks these rows apart from normal
                ' sales rows.
                mQuery = mQuery + "'Sold Returned Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "'Sold Returned Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) "
                mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Returns restart the header numbering at 100, so the return cartage row is also
            ' tranno 101.
            mtranno = 100
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                ' Header rows come straight from glmast with no ictran join, so there is one row
                ' per matching header.
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' cartcode is debited and corrcode credited, the reverse of the sales cartage row.
                mQuery = mQuery + "a.cartcode,a.corrcode,isnull(a.cartamnt,0),isnull(a.cartamnt,0),"
                mQuery = mQuery + "'To Record Cartage Expenses',"
                mQuery = mQuery + "'To Record Cartage Expenses',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' Same nonzero test as sales, so a return without cartage writes nothing at 101.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cartamnt,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Plumbing for returns debits plumbcode and credits corrcode, at tranno 102.
                mQuery = mQuery + "a.plumbcode,a.corrcode,isnull(a.plumbchgs,0),isnull(a.plumbchgs,0),"
                mQuery = mQuery + "'To Record Plumbering Expenses',"
                mQuery = mQuery + "'To Record Plumbering Expenses',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.plumbchgs,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Card charges for returns debit cardcode and credit corrcode, at tranno 103.
                mQuery = mQuery + "a.cardcode,a.corrcode,isnull(a.cardchgs,0),isnull(a.cardchgs,0),"
                mQuery = mQuery + "'To Record Card Expenses',"
                mQuery = mQuery + "'To Record Card Expenses',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cardchgs,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' For returns the positive adjamnt row debits adjcode and the negative row debits
            ' corrcode, the reverse of sales.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' A positive adjamnt of 0.40 posts 0.40 debited to adjcode and credited to
                ' corrcode.
                mQuery = mQuery + "a.adjcode,a.corrcode,isnull(a.adjamnt,0),isnull(a.adjamnt,0),"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' A negative adjamnt of -0.40 posts 0.40 debited to corrcode and credited to
                ' adjcode, at tranno 105.
                mQuery = mQuery + "a.corrcode,a.adjcode,abs(isnull(a.adjamnt,0)),abs(isnull(a.adjamnt,0)),"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "'To Record Rounding Adjustment',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                ' Paired with the >0 insert above, so exactly one rounding row is written when
                ' adjamnt is nonzero.
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)<0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' A cash refund credits cashcode and debits corrcode, at tranno 106.
                mQuery = mQuery + "a.corrcode,a.cashcode,isnull(a.collcash,0),isnull(a.collcash,0),"
                mQuery = mQuery + "'To Record Cash Collection',"
                mQuery = mQuery + "'To Record Cash Collection',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcash,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' A cheque refund credits cheqcode, at tranno 107.
                mQuery = mQuery + "a.corrcode,a.cheqcode,isnull(a.collcheq,0),isnull(a.collcheq,0),"
                mQuery = mQuery + "'To Record Cheque Collection',"
                mQuery = mQuery + "'To Record Cheque Collection',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcheq,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' A card refund credits cardcd, at tranno 108.
                mQuery = mQuery + "a.corrcode,a.cardcd,isnull(a.collcard,0),isnull(a.collcard,0),"
                mQuery = mQuery + "'To Record Collection via Debit/Credit Card',"
                mQuery = mQuery + "'To Record Collection via Debit/Credit Card',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcard,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then

                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' Commission is reversed per line: spercode is debited and the item's commcode
                ' credited. The counter is not advanced.
                mQuery = mQuery + "a.spercode,d.commcode,isnull(b.commamnt,0),isnull(b.commamnt,0),"
                mQuery = mQuery + "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                ' As in sales, only lines with a nonzero commamnt produce a reversal row.
                mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and isnull(b.commamnt,0)<>0 "
                mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Reverses commission payable by crediting the fixed '370003' and debiting
                ' commcode2, at tranno 109.
                mQuery = mQuery + "a.commcode2,'370003',isnull(a.commamnt2,0),isnull(a.commamnt2,0),"
                mQuery = mQuery + "'To Record Commission Payable',"
                mQuery = mQuery + "'To Record Commission Payable',"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From glmast" & sYearTag & " a "
                mQuery = mQuery + "where (a.iscancel is null or a.iscancel<=0) and isnull(a.commamnt2,0)<>0 "
                mQuery = mQuery + "and a.brancode=" & m_brancode & " and a.vochtype='" & m_vochtype & "' and a.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


            If Len(Trim(mErrMessage)) <= 0 Then

                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' Return COGS debits purccode and credits conscode, putting the cost back the way
                ' the sale took it out.
                mQuery = mQuery + "d.purccode,d.conscode,abs(isnull(b.costamnt,0)),abs(isnull(b.costamnt,0)),"
                mQuery = mQuery + "'To Record COGS Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "'To Record COGS Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery + "a.refno,a.pctrcode,0 "
                mQuery = mQuery + "From ictran" & sYearTag & " b "
                mQuery = mQuery + "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery + "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery + "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                ' Lines with zero or NULL cost are skipped here too, so free items leave no COGS
                ' reversal.
                mQuery = mQuery + "where (b.iscancel is null or b.iscancel<=0) and abs(isnull(b.costamnt,0))<>0 "
                mQuery = mQuery + "and b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Stamps 'TO RECORD SALES RETURNS ' on every link row of the voucher.
            mQuery = "update gltranlink" & sYearTag & " set drremarksm='" & m_remarksm & "',crremarksm='" & m_remarksm & "' where brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If
        ElseIf m_vochtype = "HRADV" Then
            ' HR vouchers read HRTran, which takes no sYearTag suffix unlike every other table
            ' here. b.empcode is written as the debit account and b.corrcode as the credit, with
            ' advamnt summed. cheqno goes into refno and pctrcode is blank. HR branches run no
            ' remarks-stamp update.
            m_remarksm = "TO RECORD ADVANCE PAYMENT TO EMPLOYEE "
            ' Reset to 0 and advanced to 1, while the insert writes the literal 1 regardless.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                ' All rows from this insert get tranno 1, even when grouping produces several
                ' rows.
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' drremarks and crremarks come from the HRTran line's own remarks and bremarks,
                ' not from m_remarksm.
                mQuery = mQuery + "b.empcode,b.corrcode,sum(isnull(b.advamnt,0)),sum(isnull(b.advamnt,0)),b.remarks,b.bremarks,"
                ' The cheque number is stored as refno, and pctrcode is written as an empty string
                ' rather than NULL.
                mQuery = mQuery + "b.cheqno,'',0 "
                ' HRTran is read without the year suffix, while the insert still targets the
                ' suffixed gltranlink table.
                mQuery = mQuery + "From HRTran b "
                mQuery = mQuery + "where (b.iscancel Is null Or b.iscancel<=0) "
                mQuery = mQuery + "And b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                ' Lines that share employee, account, remarks and cheque are summed. For example,
                ' two advances of 500 and 300 with equal remarks become one row of 800, while
                ' different remarks keep them as separate rows.
                mQuery = mQuery + "group by b.brancode,b.vochtype,b.vochno,b.vochdate,b.empcode,b.corrcode,b.remarks,b.bremarks,b.cheqno "
                ' An HRADV voucher with no live HRTran lines inserts nothing, and the final
                ' deletes then leave it with no link rows.
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


        ElseIf m_vochtype = "HRLOAN" Then
            ' Same layout as HRADV, summing loanamnt instead of advamnt.
            m_remarksm = "TO RECORD LOAN PAYMENT TO EMPLOYEE "
            ' Reset to 0 as in HRADV. The row number still comes from the literal 1 in the select.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' Identical to HRADV apart from the amount column, so the debit and credit
                ' accounts keep the same meaning.
                mQuery = mQuery + "b.empcode,b.corrcode,sum(isnull(b.loanamnt,0)),sum(isnull(b.loanamnt,0)),b.remarks,b.bremarks,"
                mQuery = mQuery + "b.cheqno,'',0 "
                mQuery = mQuery + "From HRTran b "
                mQuery = mQuery + "where (b.iscancel Is null Or b.iscancel<=0) "
                mQuery = mQuery + "And b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                ' Same grouping as HRADV, so repeated loan lines for one employee with equal
                ' remarks and cheque collapse into one row.
                mQuery = mQuery + "group by b.brancode,b.vochtype,b.vochno,b.vochdate,b.empcode,b.corrcode,b.remarks,b.bremarks,b.cheqno "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

        ElseIf m_vochtype = "HRPRL" Then
            ' Salary rows debit the fixed code '410024' and credit b.empcode with netpay summed
            ' per employee. Lines with zero netpay are left out of the sums. The summary remark is
            ' written straight into drremarks and crremarks.
            m_remarksm = "TO RECORD SALARY PAYABLE "
            ' HRPRL also resets the counter and writes the literal tranno 1 on every employee row.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery + "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,refno,pctrcode,iscancel) "
                mQuery = mQuery + "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' The remarks are the fixed 'TO RECORD SALARY PAYABLE ' text, so no per-line
                ' remark survives into the link row.
                mQuery = mQuery + "'410024',b.empcode,sum(isnull(b.netpay,0)),sum(isnull(b.netpay,0)),'" & m_remarksm & "','" & m_remarksm & "',"
                ' refno and pctrcode are both written as empty strings, because payroll lines
                ' supply neither here.
                mQuery = mQuery + "'','',0 "
                mQuery = mQuery + "From HRTran b "
                ' The filter works on individual lines, so lines of 1000 and -1000 for one
                ' employee both pass and sum to a row of 0.
                mQuery = mQuery + "where (b.iscancel Is null Or b.iscancel<=0) and isnull(b.netpay,0)<>0 "
                mQuery = mQuery + "And b.brancode=" & m_brancode & " and b.vochtype='" & m_vochtype & "' and b.vochno='" & m_vochno & "' "
                ' Grouping by employee only, so an employee with three payroll lines of 400, 350
                ' and 250 gets one row of 1000.
                mQuery = mQuery + "group by b.brancode,b.vochtype,b.vochno,b.vochdate,b.empcode "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If


        End If

        ' Reached for every voucher type, including codes that match no branch above. For such a
        ' code nothing is inserted, so this and the next delete leave no gltran or gltranlink rows
        ' for the voucher. No gltran rows are written in this sub, so gltran holds none for the
        ' voucher once this delete succeeds.
        mQuery = "delete from gltran" & sYearTag & " where iscancel=1 and brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
        ' The delete matches iscancel exactly 1, the value both flagging updates wrote, so rows
        ' with any other value are kept.
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If

        ' Runs after the gltran delete. If that delete fails, the flagged link rows stay until the
        ' next call.
        mQuery = "delete from gltranlink" & sYearTag & " where iscancel=1 and brancode=" & m_brancode & " and vochtype='" & m_vochtype & "' and vochno='" & m_vochno & "' "
        ' New link rows carry iscancel 0, so this removes only the old rows flagged at the start
        ' of the call.
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        ' A failure here leaves the new rows and the old flagged rows side by side until a later
        ' successful call removes the flagged ones.
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If

    End Sub
End Module
