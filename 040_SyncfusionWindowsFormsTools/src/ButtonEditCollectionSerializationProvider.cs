using System;
using System.ComponentModel.Design.Serialization;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.ComponentModel.Design;

namespace Syncfusion.Windows.Forms.Tools
{
    /// <summary>
    /// Specifies the serialization provider that removes the unserializable children controls
    /// of the ButtonEdit before its control collection is serialized.
    /// </summary>
    [Syncfusion.Documentation.DocumentationExcludeAttribute()]
    public class ButtonEditCollectionSerializationProvider : IDesignerSerializationProvider
    {
        /// <summary>
        /// Both fields are set once in the constructor; notifyDesigner must be non-null, or the
        /// first collection lookup throws.
        /// </summary>
        private IButtonEditDesigner notifyDesigner;
        private Control.ControlCollection collectionToWatch;

        /// <summary>
        /// Initializes a new instance of the ButtonEditCollectionSerializationProvider,
        /// </summary>
        /// <param name="collectionToWatch">The collection to watch.</param>
        /// <param name="notifyDesigner">The designer.</param>
        public ButtonEditCollectionSerializationProvider(Control.ControlCollection collectionToWatch, IButtonEditDesigner notifyDesigner)
        {
            this.collectionToWatch = collectionToWatch;
            this.notifyDesigner = notifyDesigner;
        }

        /// <summary>
        /// Gets the serializer.
        /// </summary>
        /// <param name="manager">The IDesignerSerializationManager.</param>
        /// <param name="currentSerializer">The current serializer.</param>
        /// <param name="objectType">The type of object to serialize.</param>
        /// <param name="serializerType">The type of serializer.</param>
        /// <returns>Returns null.</returns>
        public virtual object GetSerializer(IDesignerSerializationManager manager, object currentSerializer, System.Type objectType, System.Type serializerType)
        {
            if(objectType != null)
            {
                // Matches ControlCollection and any derived collection type; other object types
                // pass through untouched.
                if(objectType.IsSubclassOf(typeof(Control.ControlCollection))
                    || objectType == typeof(Control.ControlCollection))
                {
                    // Fires for every ControlCollection lookup, so the designer drops
                    // unserializable children just before the collection is written, even when
                    // another provider supplies the serializer.
                    notifyDesigner.RemoveUnserializableChildControls();
                }
            }
            // Returning null never replaces a serializer; the manager keeps asking other providers
            // or uses the default, so this provider only acts as a hook.
            return null;
        }
    }
}
