using System;
using System.Windows.Forms;

using Dalriza.Common;
using Dalriza.SDB;

namespace SequenceDiagramEditor
{
    public sealed partial class ApplicationController
    {
        // --------------------------------------------------------------------------
        private bool LoadModel()
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.InitialDirectory = ModelDocumentFolderPath;

                if (dialog.ShowDialog() != DialogResult.OK)
                {
                    return false;
                }

                return LoadModelFromFile(dialog.FileName, typeof(DiagramModel), null);
            }
        } // LoadModel

        // --------------------------------------------------------------------------
        private void SaveModel()
        {
            ModelEditorFormBase form = Form.ActiveForm as ModelEditorFormBase;

            // Without a window manager (Xvfb) no form is active: the model window with the focus, or the only one.
            Form[] modelForms = ModelForms;
            foreach (Form modelForm in modelForms)
            {
                if ((form == null) && (modelForm.ContainsFocus || (modelForms.Length == 1)))
                {
                    form = modelForm as ModelEditorFormBase;
                }
            }

            if ((form == null) || (form.ModelObject == null))
            {
                return;
            }

            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                dialog.InitialDirectory = ModelDocumentFolderPath;

                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    SaveModelToFile(form.ModelObject, dialog.FileName);
                }
            }
        } // SaveModel

        // --------------------------------------------------------------------------
        /// <summary>
        /// The application framework's custom action: this application has none.
        /// </summary>
        private void RunCustomAction()
        {
        } // RunCustomAction

        // --------------------------------------------------------------------------
        /// <summary>
        /// The check before the main form: registers the types of the model's nodes and diagram
        /// elements under the keys a model file names them by (their SerializationTypeString), so
        /// that models can be read; the application is then ready to manage models.
        /// </summary>
        private bool RunCustomCheck()
        {
            foreach (Type type in typeof(ModelNode).Assembly.GetTypes())
            {
                if (typeof(IModelElement).IsAssignableFrom(type) && type.IsClass && !type.IsAbstract && (type.GetConstructor(Type.EmptyTypes) != null))
                {
                    TypeRegistry.RegisterType(((IModelElement)Activator.CreateInstance(type)).SerializationTypeString, type);
                }
            }

            return AllowModelManagement;
        } // RunCustomCheck
    } // ApplicationController
} // SequenceDiagramEditor
