/*
 * Drives a CAD application through helper calls inherited from Publics.Methods: connecting and
 * applying a text style, minimizing or maximizing the window, prompting for values with defaults,
 * building selection sets, converting angles, switching layers and sounding audio tips. ConnectCAD
 * applies the text style only after ConnectApp reports success. The audio members share two static
 * fields, a speech synthesizer and a sound player. NewBoFang assigns the synthesizer, so the
 * speech path of TryPlayConfigSound relies on it having run first. Layer methods walk the
 * drawing's layers by index and toggle visibility through SetLayerOn.
 */
using System;
using System.Management;
using System.Media;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.UI;
using System.Windows.Forms;

using ToCAD;
using System.Speech.Synthesis;

namespace Publics 
{
    public partial class Acad : Publics.Methods
    {
        ToCAD.Entity currentEntity = null, polyLineEntity = null, PolylineEntity = null, auxiliaryEntity = null;
        // 播放中文
        private static SpeechSynthesizer speechSynthesizer = null;
        /// <summary>
        /// Shared player for the file-based branch of TryPlayConfigSound, where it is given a path,
        /// loaded and then played.
        /// </summary>
        private static SoundPlayer alertSound = null;
        /// <summary>
        /// 连接CAD并设置文字样式，返回false说明无法连通CAD
        /// </summary>
        /// <param name="Gsetup"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool ConnectCAD(GlobalSetup Gsetup = null)
        {
            // Both flags are passed as true; when ConnectApp fails, the method returns false
            // before any text style is touched.
            bool connect_cad = ConnectApp(true, true);
            if (!connect_cad)
            {
                return false;
            }
            // The style name and width come from static GlobalSetup members. TextTypy's result is
            // not checked, so a style that fails to apply still yields true.
            TextTypy(GlobalSetup.AnnotationColor, GlobalSetup.StandardMinWidth);
            return true;
        }
        /// <summary>
        /// CAD窗口放大缩小
        /// </summary>
        /// <param name="s">窗口状态：1 或 -1</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetWindow(int s)
        {
            // Only 1 minimizes and only -1 maximizes; any other value does nothing, and exceptions
            // from either call are swallowed.
            try
            {
                if (s == 1)
                {
                    MinimizeWindow();
                }
                else if (s == -1)
                {
                    MaximizeWindow();
                }
            }
            catch
            { }
        }
        #region eg:***音频模块***
        /// <summary>
        /// 测试语音引擎
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool NewBoFang()
        {
            bool QianYinQin_y = false;
            try
            {
                // Each call replaces the shared synthesizer. Speaking an empty string checks that
                // the engine works; any exception makes the method return false.
                speechSynthesizer = new SpeechSynthesizer();
                SpeakTextAsync(speechSynthesizer, "");
                QianYinQin_y = true;
            }
            catch
            {
                QianYinQin_y = false;
            }
            return QianYinQin_y;
        }
        /// <summary>
        /// 中文播放
        /// </summary>
        /// <param name="txt"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool BoFang(string txt)
        {
            try
            {
                // Returns IsValidObject's result for txt, and false if that call throws.
                return IsValidObject(txt);
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// 播放
        /// </summary>
        /// <param name="txt"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryPlayConfigSound(object txt)
        {
            // With tips disabled, nothing plays and the method returns false.
            if (!GlobalSetup.EnableTip)
            {
                return false;
            }
            // A sound file is used when system tips are off or txt equals either of two resource
            // strings; otherwise the text is spoken.
            bool useFile = !GlobalSetup.SystemTipEnabled
                || !IsNotEqualText(txt, LookupStrings.ResourceStrings.pADXAEF8bD(5106))
                || !IsNotEqualText(txt, LookupStrings.ResourceStrings.pADXAEF8bD(5118));
            if (useFile)
            {
                // The file path is confPath, then txt, then a resource suffix. If that file is
                // missing, the method returns false and plays nothing.
                string PW = (string)ConcatStrings(EssInfo.confPath, txt, LookupStrings.ResourceStrings.pADXAEF8bD(5132));
                if (!FileExists2(PW))
                {
                    return false;
                }
                // The location is set before loading so that the load reads the new file, and
                // playback starts only after that.
                SetSoundLocation(alertSound, PW);
                LoadSoundAsync(alertSound);
                PlaySound(alertSound);
            }
            else
            {
                // Pending speech is cancelled first, so a new tip does not wait in the queue
                // behind earlier ones.
                CancelAllSpeech(speechSynthesizer);
                SpeakTextAsync(speechSynthesizer, txt);
            }
            return true;
        }
        #endregion
        [MethodImpl(MethodImplOptions.NoInlining)]
        ToCAD.SelectionSet CreateSelectionSet()
        {
            // The user picks entities on screen, and the filled set is returned to the caller.
            ToCAD.SelectionSet selset = new ToCAD.SelectionSet();   //定义选择集
            SelectEntitiesOnScreen(selset);
            return selset;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static ToCAD.SelectionSet SelectWithFilter(object o, object objName)
        {
            ToCAD.SelectionSet selset = new ToCAD.SelectionSet();           // construct SelectionSet object
            // The filter always holds the entity type pair; a layer pair is added only for a
            // non-empty objName. For example, o "LINE" with objName "" gives one pair (0, "LINE"),
            // while objName "A" gives (0, "LINE") and (8, "A"), following DXF group codes 0 and 8.
            int count = 1;
            if (IsNotEqualText(objName, ""))
            {
                ++count;
            }
            short[] Dxftype = new short[count];
            object[] Dxfdata = new object[count];
            Dxftype[0] = 0;   // 实体类型
            Dxfdata[0] = o;
            if (IsNotEqualText(objName, ""))
            {
                Dxftype[1] = 8;   // 图层名
                Dxfdata[1] = objName;
            }
            SelectEntitiesFiltered(selset, Dxftype, Dxfdata);      // 选择遵照过滤器
            return selset;
        }
        /// <summary>
        /// 换算弧度
        /// </summary>
        /// <param name="DJ_in"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        double NormalizeAngle(double DJ_in)
        {
            // Angles above π map to their distance from 2π, for example 3π/2 becomes π/2. Values
            // at or below π, negatives included, pass through unchanged.
            double DJ_out = DJ_in;
            if (DJ_in > Math.PI)
            {
                DJ_out = AbsoluteValue(DJ_out - 2 * Math.PI);
            }
            return DJ_out;
        }
        /// <summary>
        /// 弧度计算
        /// </summary>
        /// <param name="ptSt"></param>
        /// <param name="ptEd"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public double PointToRadian(double[] ptSt, double[] ptEd)
        {
            // Delegates directly to AngleBetweenVectors with both point arrays.
            return AngleBetweenVectors(ptSt, ptEd);
        }
        /// <summary>
        /// Prompt函数，返回用户输入值
        /// </summary>
        /// <param name="info">提示字符</param>
        /// <param name="num">默认值：输入无效(-1)时返回该值</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int PromptInputNumber(string info, int num)
        {
            // -1 marks invalid input and is replaced by num. For example, PromptInputNumber("n",
            // 5) with bad input returns 5, so a literal -1 can never come back unless num is -1.
            int out_num = GetIntegerValue(info);
            if (out_num == -1)
            {
                out_num = num;
            }
            return out_num;
        }
        /// <summary>
        /// Prompt函数，返回用户输入值
        /// </summary>
        /// <param name="info">提示字符</param>
        /// <param name="str">默认值：输入为空时返回该值</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string PromptInputString(string info, string str)
        {
            // An empty answer is replaced by str. The false flag is passed to GetStringValue as
            // given.
            string out_str = (string)GetStringValue(false, info);
            if (AreStringsEqual(out_str, ""))
            {
                out_str = str;
            }
            return out_str;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PromptMessage(string info)
        {
            try
            {
                // Passes info to GetEntityByName and swallows any exception.
                GetEntityByName(info);
            }
            catch
            {
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool TextTypy(string bzys, float bzzk)
        {
            bool cz = false;
            try
            {
                // The style named bzys is added first. Only three recognized names receive fonts;
                // any other name leaves cz false, so the width and the active style stay
                // unchanged.
                ToCAD.TextStyle textStyle = (ToCAD.TextStyle)AddTextStyle(bzys);
                if (AreStringsEqual(bzys, LookupStrings.ResourceStrings.pADXAEF8bD(5144)))
                {
                    SetFont(textStyle, new ToCAD.FontType(LookupStrings.ResourceStrings.pADXAEF8bD(5156)));
                    cz = true;
                }
                else if (AreStringsEqual(bzys, LookupStrings.ResourceStrings.pADXAEF8bD(5168)))
                {
                    SetFont(textStyle, new ToCAD.FontType(LookupStrings.ResourceStrings.pADXAEF8bD(5176)));
                    cz = true;
                }
                else if (AreStringsEqual(bzys, LookupStrings.ResourceStrings.pADXAEF8bD(5184)))
                {
                    // This branch sets both a font file and a big font file. If either throws, the
                    // window is minimized and a message box appears, and cz stays false.
                    try
                    {
                        SetFontFile(textStyle, LookupStrings.ResourceStrings.pADXAEF8bD(5198));
                        SetBigFontFile(textStyle, LookupStrings.ResourceStrings.pADXAEF8bD(5224));
                        cz = true;
                    }
                    catch
                    {
                        SetWindow(1);
                        ShowMessage2(LookupStrings.ResourceStrings.pADXAEF8bD(5244), LookupStrings.ResourceStrings.pADXAEF8bD(5310), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    }
                }
                if (cz)
                {
                    // Width and activation happen only after a font was set. If SetTextWidth
                    // throws, the outer catch still returns the true already stored in cz.
                    SetTextWidth(textStyle, bzzk);
                    SetActiveTextStyle(bzys);
                }
            }
            catch
            { }
            return cz;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string ComposeFileName(string pj, string yjg, string ejg, string sjg, string sijg)
        {
            // Replacements run from sijg back to yjg, each on the previous result. If a
            // replacement text contains a separator handled later, it would be replaced again.
            pj = (string)ReplaceText2(pj, sijg, LookupStrings.ResourceStrings.pADXAEF8bD(5322));
            pj = (string)ReplaceText2(pj, sjg, LookupStrings.ResourceStrings.pADXAEF8bD(5328));
            pj = (string)ReplaceText2(pj, ejg, LookupStrings.ResourceStrings.pADXAEF8bD(5334));
            pj = (string)ReplaceText2(pj, yjg, LookupStrings.ResourceStrings.pADXAEF8bD(5340));
            return pj;
        }

        #region Add  new  Layer
        /// <summary>
        /// 设置图层
        /// </summary>
        /// <param name="layerName">图层名</param>
        /// <param name="color">颜色</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddLayer(string layerName, int color = -1)
        {
            // A color is set only when it is 0 or more, so the default -1 leaves the layer's color
            // alone. The layer always becomes active afterwards.
            ToCAD.Layer layer = (ToCAD.Layer)AddLayer2(layerName);
            if (color > -1)
            {
                SetLayerColor(layer, color);
            }
            SetActiveLayer(layerName);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AsCurrentLayer(string layerName)
        {
            SetActiveLayer(layerName);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ShowOrOffAllLayer(bool OnOff)
        {
            // The layer count is read again on every pass, and every layer gets the same OnOff
            // value.
            for (int i = 0; i < GetLayerCount(); i++)
            {
                SetLayerOn(GetLayerAt(i), OnOff);
            }
        }

        // 打开或关闭指定图层
        // OnOff = true 是开， OnOff = false 是关
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ShowOrOffLayer(string[] layerName, bool OnOff)
        {
            // Each requested name toggles only the first layer whose name matches through
            // StringEquals2. Names with no matching layer are skipped without error.
            for (int i = 0; i < layerName.Length; i++)
            {
                for (int j = 0; j < GetLayerCount(); j++)
                {
                    if (StringEquals2(layerName[i], GetLayerName2(GetLayerAt(j))))
                    {
                        SetLayerOn(GetLayerAt(j), OnOff);
                        break;
                    }
                }
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void CloseOtherLayer(string[] layerName, bool OnOff)
        {
            // Matching uses StringContains with the listed entry first and the layer name second,
            // not the exact comparison ShowOrOffLayer uses. Only layers matching no entry receive
            // OnOff, and matched layers are left as they are.
            for (int i = 0; i < GetLayerCount(); i++)
            {
                bool found = false;
                for (int j = 0; j < layerName.Length; j++)
                {
                    if (StringContains(layerName[j], GetLayerName2(GetLayerAt(i))))
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    SetLayerOn(GetLayerAt(i), OnOff);
                }
            }
        }
        #endregion
    }
}
