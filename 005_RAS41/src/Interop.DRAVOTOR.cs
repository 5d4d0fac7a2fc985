/*
 * Declares managed bindings to COM components: a flow interface, a geometry interface, a
 * dispatch-only callback interface with matching delegate types, and a triangulation interface
 * with a creatable class. The runtime's COM interop marshals every string as a BSTR and copies
 * each [In, Out] ref argument back after the call. No managed state lives here; the behaviour
 * belongs to the COM objects named by the Guid attributes. Only clsTINClass is declared as a class
 * that can be created.
 */
namespace RAS41
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid must match the interface identifier the COM object accepts; casting a COM object
    /// that lacks it to this interface throws InvalidCastException.
    /// </summary>
    [ComImport, Guid("085C53D6-3C40-475E-9125-3BFC1BA4910B"), TypeLibType((short) 0x10d0)]
    public interface _HECRASFlow
    {
        /// <summary>
        /// All five arguments are ref strings, so callers must pass variables rather than literals,
        /// and the callee may overwrite any of them.
        /// </summary>
        [DispId(0x60020000)]
        int UnsteadyBoundaryIndex([In, Out, MarshalAs(UnmanagedType.BStr)] ref string River, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string Reach, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string RS, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string StorageArea, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string Connection);
    }

    [ComImport, TypeLibType((short) 0x10d0), Guid("65BE9CC9-FEF2-46AE-8747-9BA8A25741BC")]
    public interface _HECRASGeometry
    {
        [DispId(0x60020000)]
        int nRiver();
        [DispId(0x60020001)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string RiverName([In, Out] ref int riv);
        [DispId(0x60020002)]
        int RiverIndex([In, Out, MarshalAs(UnmanagedType.BStr)] ref string RiverName);
        /// <summary>
        /// Geometry members take their integer indices by ref, so each index must sit in a writable
        /// variable. For example, ReachName needs riv and rch set before the call.
        /// </summary>
        [DispId(0x60020003)]
        int nReach([In, Out] ref int riv);
        [DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ReachName([In, Out] ref int riv, [In, Out] ref int rch);
        [DispId(0x60020005)]
        int ReachIndex([In, Out] ref int riv, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string ReachName);
        [DispId(0x60020006)]
        int ReachInvert_nPoints([In, Out] ref int riv, [In, Out] ref int rch);
        /// <summary>
        /// Both arrays go by reference as SAFEARRAYs, so after the call PointX and PointY may point
        /// to new arrays built by the callee. Read them from the variables afterwards.
        /// </summary>
        [DispId(0x60020007)]
        void ReachInvert_Points([In, Out] ref int riv, [In, Out] ref int rch, [In, Out] ref Array PointX, [In, Out] ref Array PointY);
        [DispId(0x60020008)]
        int nNode([In, Out] ref int riv, [In, Out] ref int rch);
        [DispId(0x60020009)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string NodeRS([In, Out] ref int riv, [In, Out] ref int rch, [In, Out] ref int n);
        [DispId(0x6002000a)]
        int NodeIndex([In, Out] ref int riv, [In, Out] ref int rch, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string RS);
        [DispId(0x6002000b)]
        int NodeType([In, Out] ref int riv, [In, Out] ref int rch, [In, Out] ref int n);
        [DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string NodeCType([In, Out] ref int riv, [In, Out] ref int rch, [In, Out] ref int n);
        [DispId(0x6002000d)]
        int NodeCutLine_nPoints([In, Out] ref int riv, [In, Out] ref int rch, [In, Out] ref int n);
        [DispId(0x6002000e)]
        void NodeCutLine_Points([In, Out] ref int riv, [In, Out] ref int rch, [In, Out] ref int n, [In, Out] ref Array PointX, [In, Out] ref Array PointY);
        [DispId(0x6002000f)]
        void Save();
    }

    /// <summary>
    /// Members are invoked through IDispatch by DispId rather than by vtable slot, so the values 1
    /// and 2, not the order of declaration, must match the component.
    /// </summary>
    [ComImport, Guid("53AE5967-B94D-4A9F-A87D-2E61357C1439"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short) 0x1090)]
    public interface __HECRASController
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void ComputeProgressBar([In] float Progress);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void ComputeProgressMessage([In, MarshalAs(UnmanagedType.BStr)] string msg);
    }

    /// <summary>
    /// Its signature mirrors ComputeProgressBar so a handler of this type fits that callback;
    /// ComVisible(false) keeps the delegate out of what COM sees.
    /// </summary>
    [ComVisible(false)]
    public delegate void __HECRASController_ComputeProgressBarEventHandler([In] float Progress);

    /// <summary>
    /// Pairs with ComputeProgressMessage in the same way; msg arrives as a BSTR converted to a
    /// managed string.
    /// </summary>
    [ComVisible(false)]
    public delegate void __HECRASController_ComputeProgressMessageEventHandler([In, MarshalAs(UnmanagedType.BStr)] string msg);

    [ComImport, Guid("F4548479-E566-4E6A-B79C-E76120C47540"), TypeLibType((short) 0x10d0)]
    public interface _clsTIN
    {
        /// <summary>
        /// Coordinates and ItemData are passed by ref, so each argument must be a writable
        /// variable.
        /// </summary>
        [DispId(0x60020000)]
        void AddPoint([In, Out] ref double X, [In, Out] ref double Y, [In, Out] ref double z, [In, Out] ref int ItemData);
        [DispId(0x60020001)]
        void AddTriangle([In, Out] ref int pt1, [In, Out] ref int pt2, [In, Out] ref int pt3);
        [DispId(0x60020002)]
        int TriangleCount();
        [DispId(0x60020003)]
        int PointCount();
        [DispId(0x60020004)]
        double PointX([In, Out] ref int Index);
        [DispId(0x60020005)]
        double PointY([In, Out] ref int Index);
        [DispId(0x60020006)]
        double PointZ([In, Out] ref int Index);
        [DispId(0x60020007)]
        int PointItemData([In, Out] ref int Index);
        [DispId(0x60020009)]
        int EdgeCount();
        [DispId(0x6002000a)]
        void EdgePoints([In, Out] ref int Index, [In, Out] ref double X1, [In, Out] ref double Y1, [In, Out] ref double X2, [In, Out] ref double Y2);
        [DispId(0x6002000b)]
        void Load_3dm([In, Out, MarshalAs(UnmanagedType.BStr)] ref string filename);
        /// <summary>
        /// All seven arguments are in-out, so any of them, including both arrays, may hold
        /// different values or instances after the call.
        /// </summary>
        [DispId(0x60020010)]
        void TriangleCountourArea([In, Out] ref int triangleIndex, [In, Out] ref Array nodalValues, [In, Out] ref double CMax, [In, Out] ref double CMin, [In, Out] ref int n, [In, Out] ref Array X, [In, Out] ref Array Y);
    }

    /// <summary>
    /// Creating this class with new makes COM instantiate the coclass with this Guid.
    /// ClassInterface None means no class interface is generated, so callers reach it only through
    /// the interfaces it implements.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType((short) 2), Guid("AD67736E-39F9-4DD6-972F-19B5AEECCE10")]
    public class clsTINClass : _clsTIN, clsTIN
    {
        /// <summary>
        /// Each extern member forwards to the COM object, and its DispId equals that of the
        /// matching _clsTIN member, so calls through the class and through the interface reach the
        /// same member.
        /// </summary>
        [DispId(0x60020000)]
        public virtual extern void AddPoint([In, Out] ref double X, [In, Out] ref double Y, [In, Out] ref double z, [In, Out] ref int ItemData);
        [DispId(0x60020001)]
        public virtual extern void AddTriangle([In, Out] ref int pt1, [In, Out] ref int pt2, [In, Out] ref int pt3);
        [DispId(0x60020002)]
        public virtual extern int TriangleCount();
        [DispId(0x60020003)]
        public virtual extern int PointCount();
        [DispId(0x60020004)]
        public virtual extern double PointX([In, Out] ref int Index);
        [DispId(0x60020005)]
        public virtual extern double PointY([In, Out] ref int Index);
        [DispId(0x60020006)]
        public virtual extern double PointZ([In, Out] ref int Index);
        [DispId(0x60020007)]
        public virtual extern int PointItemData([In, Out] ref int Index);
        [DispId(0x60020009)]
        public virtual extern int EdgeCount();
        [DispId(0x6002000a)]
        public virtual extern void EdgePoints([In, Out] ref int Index, [In, Out] ref double X1, [In, Out] ref double Y1, [In, Out] ref double X2, [In, Out] ref double Y2);
        [DispId(0x6002000b)]
        public virtual extern void Load_3dm([In, Out, MarshalAs(UnmanagedType.BStr)] ref string filename);
        [DispId(0x60020010)]
        public virtual extern void TriangleCountourArea([In, Out] ref int triangleIndex, [In, Out] ref Array nodalValues, [In, Out] ref double CMax, [In, Out] ref double CMin, [In, Out] ref int n, [In, Out] ref Array X, [In, Out] ref Array Y);
    }
}
