/*
 * Holds one object's transform data: paired start (_0) and end (_1) values for translation,
 * rotation and scale on each axis, plus public flags for which transforms were applied and whether
 * the object is selected.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace Prototype
{
    public class ObjectItem
    {
        /// <summary>
        /// These fields are readonly and there is no constructor, so each instance keeps these
        /// initial values.
        /// </summary>
        public readonly double TranslationX_0 = 0.0;
        public readonly double TranslationY_0 = 0.0;
        public readonly double TranslationZ_0 = 0.0;
        public readonly double TranslationX_1 = 4.3;
        public readonly double TranslationY_1 = 0.0;
        public readonly double TranslationZ_1 = 0.0;

        public readonly double RotationX_0 = 0.0;
        public readonly double RotationY_0 = 0.0;
        public readonly double RotationZ_0 = 0.0;
        public readonly double RotationX_1 = 43.2;
        public readonly double RotationY_1 = 0.0;
        public readonly double RotationZ_1 = 0.0;

        /// <summary>
        /// A start scale of 1.0 leaves size unchanged.
        /// </summary>
        public readonly double ScaleX_0 = 1.0;
        public readonly double ScaleY_0 = 1.0;
        public readonly double ScaleZ_0 = 1.0;
        public readonly double ScaleX_1 = 1.4;
        public readonly double ScaleY_1 = 0.0;
        public readonly double ScaleZ_1 = 0.0;

        /// <summary>
        /// All flags start false and are public, so any code can change them.
        /// </summary>
        public bool transformed = false;
        public bool translated = false;
        public bool rotated = false;
        public bool scaled = false;

        public bool selected = false;
    }
}
