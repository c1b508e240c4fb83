// Stand-in for Microsoft.Office.Core (office.dll), the members 001_Kap12 uses: the WordArt presets.
namespace Microsoft.Office.Core
{
    public enum MsoPresetTextEffect
    {
        msoTextEffectMixed = -2,
        msoTextEffect1 = 0, msoTextEffect2, msoTextEffect3, msoTextEffect4, msoTextEffect5, msoTextEffect6,
        msoTextEffect7, msoTextEffect8, msoTextEffect9, msoTextEffect10, msoTextEffect11, msoTextEffect12,
        msoTextEffect13, msoTextEffect14, msoTextEffect15, msoTextEffect16, msoTextEffect17, msoTextEffect18,
        msoTextEffect19, msoTextEffect20, msoTextEffect21, msoTextEffect22, msoTextEffect23, msoTextEffect24,
        msoTextEffect25, msoTextEffect26, msoTextEffect27, msoTextEffect28, msoTextEffect29, msoTextEffect30
    }

    public enum MsoPresetTextEffectShape
    {
        msoTextEffectShapeMixed = -2,
        msoTextEffectShapePlainText = 1, msoTextEffectShapeStop, msoTextEffectShapeTriangleUp,
        msoTextEffectShapeTriangleDown, msoTextEffectShapeChevronUp, msoTextEffectShapeChevronDown,
        msoTextEffectShapeRingInside, msoTextEffectShapeRingOutside, msoTextEffectShapeArchUpCurve,
        msoTextEffectShapeArchDownCurve, msoTextEffectShapeCircleCurve, msoTextEffectShapeButtonCurve,
        msoTextEffectShapeArchUpPour, msoTextEffectShapeArchDownPour, msoTextEffectShapeCirclePour,
        msoTextEffectShapeButtonPour, msoTextEffectShapeCurveUp, msoTextEffectShapeCurveDown,
        msoTextEffectShapeCanUp, msoTextEffectShapeCanDown, msoTextEffectShapeWave1, msoTextEffectShapeWave2,
        msoTextEffectShapeDoubleWave1, msoTextEffectShapeDoubleWave2, msoTextEffectShapeInflate,
        msoTextEffectShapeDeflate, msoTextEffectShapeInflateBottom, msoTextEffectShapeDeflateBottom,
        msoTextEffectShapeInflateTop, msoTextEffectShapeDeflateTop, msoTextEffectShapeDeflateInflate,
        msoTextEffectShapeDeflateInflateDeflate, msoTextEffectShapeFadeRight, msoTextEffectShapeFadeLeft,
        msoTextEffectShapeFadeUp, msoTextEffectShapeFadeDown, msoTextEffectShapeSlantUp,
        msoTextEffectShapeSlantDown, msoTextEffectShapeCascadeUp, msoTextEffectShapeCascadeDown
    }
}
