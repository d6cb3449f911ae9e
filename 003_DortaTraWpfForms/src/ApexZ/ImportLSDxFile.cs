/*
 * Imports an LSDx file chosen by the user and shows it in the LSD import window, which saves
 * through ApexDataDownload.DownloadDataToDatabase. Import first reads the file as a tar archive
 * and extracts its first entry into a pooled memory stream. If any step of that throws, it reopens
 * the file as plain text instead. Both paths hand a StreamReader to the showDialog delegate, whose
 * boolean becomes the import result.
 */
using System;
using System.IO;
using SevenZipExtractor;
using WinForms = System.Windows.Forms;
using Telerik.Windows.Controls;
using System.Windows;
using Microsoft.IO;
using System.Windows.Interop;
using QuaveTix.Views.LSDxFile;
using System.Windows.Media;

namespace DortaTra.WpfForms.ApexZ
{
    public class ImportLSDxFile
    {
        public static bool GetFileNameAndImport(WinForms::Form mainForm, ImageSource image)
        {
            var openDialog = new WinForms::OpenFileDialog { Filter = @"LSDx Files(*.LSDx)|*.LSDx" };
            // The dialog's result is not checked. A cancel leaves FileName empty, and the method
            // then returns true without importing.
            openDialog.ShowDialog();
            if (!string.IsNullOrEmpty(openDialog.FileName))
            {
                return Import(openDialog.FileName, stream => ShowDialog(mainForm, image, stream));
            }

            return true;
        }

        /// <summary>
        /// Reads the file and hands a reader over its data to showDialog, whose result is returned.
        /// </summary>
        internal static bool Import(string fileName, Func<StreamReader, bool> showDialog)
        {
                try
                {
                    using (var fs = File.Open(fileName, FileMode.Open))
                    {
                        using (var tar = new ArchiveFile(fs, SevenZipFormat.Tar))
                        {
                            var manager = new RecyclableMemoryStreamManager();
                            using (var lsdxEntryStream = manager.GetStream())
                            {
                                // Only the first archive entry is read, and an archive with no
                                // entries throws here.
                                tar.Entries[0].Extract(lsdxEntryStream);
                                // Extraction leaves the position at the end of the stream, so it
                                // is rewound for the reader to start at the first byte.
                                lsdxEntryStream.Position = 0;

                                var dialogResult = showDialog(new StreamReader(lsdxEntryStream));
                                lsdxEntryStream.Dispose();
                                return dialogResult;

                            }
                        }
                    }
                }
                catch (Exception)
                {
                    // Assume old plain text file format
                    return showDialog(new StreamReader(fileName));
                }
        }

        private static bool ShowDialog(WinForms::Form mainForm, ImageSource image, StreamReader stream)
        {
            var win = new LSDImportWindow(stream, ApexDataDownload.DownloadDataToDatabase, image);
            var radWindow = win as RadWindow;
            radWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            radWindow.HostCreated += (sender, args) =>
            {
                // Create WindowInteropHelper class around the dialog window 
                var owner = new WindowInteropHelper(args.HostWindow);
                // Attach the Windows Forms main window to the dialog window's owner property 
                owner.Owner = mainForm.Handle;
            };

            radWindow.ShowDialog();

            // A window closed without setting DialogResult counts as false.
            if (radWindow.DialogResult.HasValue)
            {
                return radWindow.DialogResult.Value;
            }

            return false;
        }
    }
}
