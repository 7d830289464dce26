/*
 * Exposes named images from the inherited resource set as static Bitmap properties. Each getter
 * asks the inherited ResourceManager for the object stored under a key string identical to the
 * property name, using the inherited Culture, and casts the result to Bitmap. Nothing is cached
 * here, so every read performs a fresh lookup.
 */
using System.Drawing;
using Galtarix.VRS.Administration.Console.Properties;

namespace Galtarix.VRS.Administration.Console
{
    /// <summary>
    /// This class is a representation of Resources class library.
    /// </summary>
    class ResourcesExt : Resources
    {
        /// <summary>
        /// The key string must match the resource entry name exactly; renaming the property does
        /// not rename the key, and a key absent from the resources makes GetObject return null,
        /// which the cast passes through as null.
        /// </summary>
        public static Bitmap IMG_About
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_About", Culture);
                // If the stored object is not a Bitmap, this cast throws InvalidCastException.
                return ((Bitmap)(obj));
            }
        }

        /// <summary>
        /// Same lookup as IMG_About; the About images differ only in their key string.
        /// </summary>
        public static Bitmap IMG_AboutBasic
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_AboutBasic", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_AboutElite
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_AboutElite", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_AboutProfessional
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_AboutProfessional", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_AboutVRS
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_AboutVRS", Culture);
                return ((Bitmap)(obj));
            }
        }

        /// <summary>
        /// From here on the keys carry a _32x32 suffix, which must appear in the resource entry
        /// name as well.
        /// </summary>
        public static Bitmap IMG_activate_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_activate_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_condition_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_condition_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_galtarix_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_galtarix_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_organize_profiles_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_organize_profiles_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_password_screen_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_password_screen_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_scanner_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_scanner_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_train_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_train_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_vrs_BlueEmblem_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_vrs_BlueEmblem_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_vrs_logo_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_vrs_logo_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap IMG_vrs_preferences_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_vrs_preferences_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }

        /// <summary>
        /// A new image follows the same pattern: a static getter whose key string equals the
        /// resource entry name, cast to Bitmap.
        /// </summary>
        public static Bitmap IMG_warning_32x32
        {
            get
            {
                object obj = ResourceManager.GetObject("IMG_warning_32x32", Culture);
                return ((Bitmap)(obj));
            }
        }
    }
}
