// Stand-in for the host's VGCore interop types: interfaces and enums with only the members that
// the add-ins call, and no behaviour. The host program implements them; it is not rebuilt here.
namespace Cyrofen.Interop.VGCore
{
    public enum cdrUnit { cdrTenthMicron = 1, cdrInch, cdrMillimeter, cdrCentimeter }
    public enum cdrTextLanguage { cdrEnglishUS = 1 }
    public enum cdrLensType { cdrLensMagnify = 1 }
    public enum cdrFilter { cdrPNG = 1 }
    public enum cdrExportRange { cdrSelection = 1 }
    public enum cdrImageType { cdrRGBColorImage = 1 }
    public enum cdrAntiAliasingType { cdrNoAntiAliasing = 1 }
    public enum cdrCompressionType { cdrCompressionJPEG = 1 }
    public enum cdrReferencePoint { cdrTopLeft = 1, cdrTopMiddle, cdrTopRight, cdrMiddleLeft, cdrMiddleRight, cdrBottomLeft, cdrBottomMiddle, cdrBottomRight }
    public enum cdrFlipAxes { cdrFlipHorizontal = 1, cdrFlipVertical, cdrFlipBoth }
    [System.Flags]
    public enum cdrAlignType { cdrAlignHCenter = 1, cdrAlignVCenter = 2 }
    public enum cdrTextAlignOrigin { cdrTextAlignBoundingBox = 1 }
    public enum cdrAlignDistributeH { cdrAlignDistributeHNone = 1, cdrAlignDistributeHAlignCenter, cdrAlignDistributeHDistributeCenter }
    public enum cdrAlignDistributeV { cdrAlignDistributeVNone = 1, cdrAlignDistributeVAlignCenter, cdrAlignDistributeVDistributeCenter }
    public enum cdrAlignShapesTo { cdrAlignShapesToLastSelected = 1, cdrAlignShapesToCenterOfPage }
    public enum cdrDistributeArea { cdrDistributeToSelection = 1 }

    public interface ICUIDataSourceFactory
    {
        object CreateDataSource(string DataSourceName, DataSourceProxy Proxy);
    }

    public interface ICUIApplication
    {
        void RegisterDataSource(string DataSourceName, ICUIDataSourceFactory Factory, object Listener, bool Flag);
    }

    public interface DataSourceProxy
    {
        Application Application { get; }
        void UpdateListeners(string Properties);
    }

    public interface Application
    {
        Application Application { get; }
        string LanguagePath { get; }
        bool Optimization { get; set; }
        FrameWork FrameWork { get; }
        cdrTextLanguage UILanguage { get; }
        Document ActiveDocument { get; }
        Page ActivePage { get; }
        Layer ActiveLayer { get; }
        Shape ActiveSelection { get; }
        ShapeRange ActiveSelectionRange { get; }
        double ConvertUnits(double Value, cdrUnit FromUnit, cdrUnit ToUnit);
        Color CreateColor(string ColorString);
    }

    public interface FrameWork
    {
        void ShowDialog(string Guid);
        void HideDialog(string Guid);
    }

    public interface Document
    {
        cdrUnit Unit { get; set; }
        Rulers Rulers { get; }
        Palette Palette { get; }
        Page MasterPage { get; }
        Pages Pages { get; }
        Window ActiveWindow { get; }
        cdrReferencePoint ReferencePoint { get; set; }
        void BeginCommandGroup(string Name);
        void EndCommandGroup();
        void Undo(int Levels);
        void ClearUndoList();
        void ClearSelection();
        Document Duplicate();
        ExportFilter ExportBitmap(string FileName, cdrFilter Filter, cdrExportRange Range, cdrImageType ImageType, int Width, int Height, double ResolutionX, double ResolutionY, cdrAntiAliasingType AntiAliasing, bool Dithered, bool Transparent, bool UseColorProfile, bool MaintainLayers, cdrCompressionType Compression);
    }

    public interface Rulers
    {
        cdrUnit HUnits { get; set; }
        cdrUnit VUnits { get; set; }
    }

    public interface Window
    {
        View ActiveView { get; }
    }

    public interface View
    {
        void ToFitPage();
    }

    public interface ExportFilter
    {
        void Finish();
    }

    public interface Palette
    {
        int FindColor(string Name);
        Color this[int Index] { get; }
    }

    public interface Color
    {
        string HexValue { get; }
        void SetName(string Name);
        bool UserAssignEx(int ParentWindow);
        void RGBAssign(int Red, int Green, int Blue);
        void RegistrationAssign();
    }

    public interface Properties
    {
        object this[string Name, int Index] { get; set; }
    }

    public interface Pages
    {
        int Count { get; }
        Page First { get; }
        Page Last { get; }
    }

    public interface Page
    {
        string Name { get; }
        int Index { get; }
        double SizeWidth { get; set; }
        double SizeHeight { get; set; }
        Layers Layers { get; }
        Shapes Shapes { get; }
        Properties Properties { get; }
        Layer CreateLayer(string Name);
        void SetSize(double Width, double Height);
        void Delete();
    }

    public interface Layers
    {
        int Count { get; }
        Layer Bottom { get; }
        Layer this[object IndexOrName] { get; }
    }

    public interface Layer
    {
        string Name { get; }
        bool IsGuidesLayer { get; }
        bool Visible { get; set; }
        Shapes Shapes { get; }
        Properties Properties { get; }
        void Activate();
        void MoveAbove(Layer Layer);
        void Paste();
        void Delete();
        Shape CreateRectangle(double Left, double Top, double Right, double Bottom, int RadiusUL = 0, int RadiusUR = 0, int RadiusLR = 0, int RadiusLL = 0);
        Shape CreateEllipse2(double CenterX, double CenterY, double Radius1, double Radius2, double StartAngle, double EndAngle, bool Pie);
    }

    public interface Shapes
    {
        int Count { get; }
        Shape this[object IndexOrName] { get; }
        ShapeRange All();
    }

    public interface Shape
    {
        string Name { get; set; }
        bool Visible { get; set; }
        bool Locked { get; set; }
        double LeftX { get; }
        double RightX { get; }
        double TopY { get; }
        double BottomY { get; }
        double CenterX { get; set; }
        double CenterY { get; set; }
        double SizeWidth { get; }
        double SizeHeight { get; }
        Fill Fill { get; }
        Outline Outline { get; }
        Style Style { get; }
        Effect CreateLens(cdrLensType Type, double Amount);
        void CopyToLayer(Layer Layer);
        void CreateSelection();
        void AddToSelection();
        Shape Group();
        void Ungroup();
        void Copy();
        void Delete();
        Shape Duplicate(double OffsetX, double OffsetY);
        void Rotate(double Angle);
        Shape Weld(Shape Target, bool LeaveSource, bool LeaveTarget);
        void AlignToShape(cdrAlignType Type, Shape Shape, cdrTextAlignOrigin TextAlignOrigin);
        object CustomCommand(string ComponentID, string CommandID, params object[] Parameters);
        void AlignAndDistribute(cdrAlignDistributeH MethodH, cdrAlignDistributeV MethodV, cdrAlignShapesTo AlignTo, cdrDistributeArea DistributeArea, bool UseOutline = false, cdrTextAlignOrigin TextAlignOrigin = cdrTextAlignOrigin.cdrTextAlignBoundingBox);
    }

    public interface ShapeRange
    {
        double PositionX { get; }
        double PositionY { get; }
        double SizeWidth { get; }
        double SizeHeight { get; }
        Shape Group();
        void CreateSelection();
        void OrderFrontOf(Shape Shape);
        Document CreateDocumentFrom(bool TemporaryDocument);
        void MoveToLayer(Layer Layer);
        void Stretch(double StretchX, double StretchY, bool StretchCharactersSize);
        void Move(double DeltaX, double DeltaY);
        void Flip(cdrFlipAxes Axes);
    }

    public interface Fill
    {
        Color UniformColor { get; }
        void ApplyNoFill();
        void ApplyUniformFill(Color Color);
    }

    public interface Outline
    {
        void SetNoOutline();
    }

    public interface Style
    {
        void StringAssign(string StyleString);
    }

    public interface Effect
    {
        EffectLens Lens { get; }
    }

    public interface EffectLens
    {
        bool RemoveFace { get; set; }
        void Freeze();
    }
}

namespace Cyrofen.Interop.CyrofenDRAW
{
    // The dialog names these in place of VGCore's; they are the same host objects.
    public interface Shape : VGCore.Shape
    {
    }

    public interface ShapeRange : VGCore.ShapeRange
    {
    }
}
