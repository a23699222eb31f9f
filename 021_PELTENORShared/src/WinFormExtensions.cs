/*
 * Extension methods that show a form or a modal dialog against an owner window from any thread.
 * With no owner, the form is shown unowned. If the owner is disposed or has no handle, nothing is
 * shown and the dialog methods return Cancel. Off the UI thread, each method calls itself again
 * through the owner's Invoke or BeginInvoke, so the form is shown on the owner's thread. Dialog
 * methods block for a result; form methods return at once.
 */
using System;
using System.Windows.Forms;

namespace PELTENOR.Shared
{
    public static class WinFormExtensions
    {
        public static DialogResult ShowDialogSafe(this Form owner, Func<Form> dialogFactory)
        {
            if (dialogFactory == null)
                throw new ArgumentNullException(nameof(dialogFactory));

            if (owner == null)
            {
                // With no owner the dialog belongs to no window; the using disposes it once it
                // closes.
                using (var orphanDialog = dialogFactory())
                    return orphanDialog.ShowDialog();
            }

            // Checked before the factory runs, so no dialog is built for an owner that cannot host
            // it.
            if (owner.IsDisposed || !owner.IsHandleCreated)
                return DialogResult.Cancel;

            if (owner.InvokeRequired)
            {
                try
                {
                    // Invoke blocks until the repeated call, now on the UI thread where
                    // InvokeRequired is false, returns the result; if the owner is disposed or
                    // loses its handle meanwhile, the catches turn that into Cancel.
                    return (DialogResult)owner.Invoke(new Func<DialogResult>(() => owner.ShowDialogSafe(dialogFactory)));
                }
                catch (ObjectDisposedException)
                {
                    return DialogResult.Cancel;
                }
                catch (InvalidOperationException)
                {
                    return DialogResult.Cancel;
                }
            }

            // The factory runs on the owner's thread, and the dialog is disposed here because
            // closing a modal dialog does not dispose it.
            using (var modalForm = dialogFactory())
                return modalForm.ShowDialog(owner);
        }

        public static void ShowFormSafe(this Form owner, Func<Form> formFactory)
        {
            if (formFactory == null)
                throw new ArgumentNullException(nameof(formFactory));

            if (owner == null)
            {
                formFactory().Show();
                return;
            }

            if (owner.IsDisposed || !owner.IsHandleCreated)
                return;

            if (owner.InvokeRequired)
            {
                try
                {
                    // BeginInvoke only queues the call and returns, so the caller cannot tell
                    // whether the form was shown.
                    owner.BeginInvoke(new MethodInvoker(() => owner.ShowFormSafe(formFactory)));
                }
                catch (ObjectDisposedException)
                {
                    return;
                }
                catch (InvalidOperationException)
                {
                    return;
                }

                return;
            }

            // The modeless form is not disposed here; closing a form shown with Show disposes it.
            formFactory().Show(owner);
        }

        public static DialogResult ShowDialogSafe(this Form owner, Form dialog)
        {
            if (dialog == null)
                throw new ArgumentNullException(nameof(dialog));

            // Unlike the factory overload, this one never disposes the dialog; the caller owns it.
            if (dialog.IsDisposed)
                return DialogResult.Cancel;

            if (owner == null)
                return dialog.ShowDialog();

            if (owner.IsDisposed || !owner.IsHandleCreated)
                return DialogResult.Cancel;

            if (owner.InvokeRequired)
            {
                try
                {
                    return (DialogResult)owner.Invoke(new Func<DialogResult>(() => owner.ShowDialogSafe(dialog)));
                }
                catch (ObjectDisposedException)
                {
                    return DialogResult.Cancel;
                }
                catch (InvalidOperationException)
                {
                    return DialogResult.Cancel;
                }
            }

            return dialog.ShowDialog(owner);
        }

        public static void ShowFormSafe(this Form owner, Form form)
        {
            if (form == null)
                throw new ArgumentNullException(nameof(form));

            if (form.IsDisposed)
                return;

            if (owner == null)
            {
                // A form that is already open is restored if minimized and brought to the front
                // instead of being shown again.
                if (!form.Visible)
                    form.Show();
                else
                {
                    if (form.WindowState == FormWindowState.Minimized)
                        form.WindowState = FormWindowState.Normal;
                    form.Activate();
                }
                return;
            }

            if (owner.IsDisposed || !owner.IsHandleCreated)
                return;

            if (owner.InvokeRequired)
            {
                try
                {
                    owner.BeginInvoke(new MethodInvoker(() => owner.ShowFormSafe(form)));
                }
                catch (ObjectDisposedException)
                {
                    return;
                }
                catch (InvalidOperationException)
                {
                    return;
                }

                return;
            }

            if (!form.Visible)
            {
                form.Show(owner);
                return;
            }

            if (form.WindowState == FormWindowState.Minimized)
                form.WindowState = FormWindowState.Normal;

            form.Activate();
        }
    }
}
