' Stand-in for the communication part of the terminal SDK's definitions (Bt.LibDef): the structures
' that Bt.CommLib's Bluetooth, Utility and RQMgr stand-ins take and fill. The rest of LibDef is in
' Bt.LibDef.vb.
Imports System.Runtime.InteropServices

Namespace Bt
    Partial Public NotInheritable Class LibDef

        ''' <summary>A Bluetooth unit as inquiry lists it and BiCom connects to it.</summary>
        Public Structure BT_BLUETOOTH_TARGET
            Public name As String
            Public addr As String
        End Structure

        ''' <summary>One network adapter's address, filled by Utility.btGetNetworkAdapter.</summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure BT_NETADPT_IPADDR_PARAM
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=16)>
            Public ipaddress As String
        End Structure

        ''' <summary>
        ''' A real-time request: the host database and table, the number of key (condition) properties
        ''' and the number of new-field properties (records to insert, or fields to select).
        ''' </summary>
        Public Structure BT_RQ_DBINFO
            Public dbName As String
            Public tblName As String
            Public keyFieldNum As UInteger
            Public newFieldNum As UInteger
        End Structure

        ''' <summary>One property of a real-time request or result: field index, data and operator.</summary>
        Public Structure BT_RQ_DBPROP
            Public index As UInteger
            Public data As String
            Public ope As Byte
        End Structure

    End Class
End Namespace
