// Stand-in for WinSCP's operation results and event arguments (TransferOperationResult, RemovalOperationResult, TransferEventArgs, FileTransferProgressEventArgs), as AI_FTP (011) reads them.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace WinSCP
{
    /// <summary>The errors of one operation, one a file that failed.</summary>
    public sealed class OperationFailureCollection : ReadOnlyCollection<Exception>
    {
        internal OperationFailureCollection() : base(new List<Exception>())
        {
        }

        internal void Add(Exception e)
        {
            Items.Add(e);
        }

        public override string ToString()
        {
            var messages = new List<string>();
            foreach (Exception e in this) messages.Add(e.Message);
            return string.Join(Environment.NewLine, messages);
        }
    }

    public class OperationResultBase
    {
        internal OperationResultBase()
        {
            Failures = new OperationFailureCollection();
        }

        public OperationFailureCollection Failures { get; private set; }

        public bool IsSuccess { get { return Failures.Count == 0; } }

        /// <summary>Throws the first failure, if any.</summary>
        public void Check()
        {
            if (!IsSuccess)
            {
                throw new InvalidOperationException(Failures[0].Message, Failures[0]);
            }
        }
    }

    public sealed class TransferOperationResult : OperationResultBase
    {
        internal TransferOperationResult()
        {
            Transfers = new List<TransferEventArgs>();
        }

        /// <summary>The files that were transferred.</summary>
        public List<TransferEventArgs> Transfers { get; private set; }
    }

    public sealed class RemovalOperationResult : OperationResultBase
    {
    }

    public sealed class TransferEventArgs : EventArgs
    {
        internal TransferEventArgs(string fileName)
        {
            FileName = fileName;
        }

        /// <summary>The source path of the transferred file.</summary>
        public string FileName { get; private set; }
    }

    public sealed class FileTransferProgressEventArgs : EventArgs
    {
        internal FileTransferProgressEventArgs(string fileName, string directory, double overallProgress, double fileProgress, int cps)
        {
            FileName = fileName;
            Directory = directory;
            OverallProgress = overallProgress;
            FileProgress = fileProgress;
            CPS = cps;
        }

        /// <summary>The source path of the file being transferred, and its folder.</summary>
        public string FileName { get; private set; }
        public string Directory { get; private set; }

        /// <summary>0 to 1 over all files of the operation, and for the current file.</summary>
        public double OverallProgress { get; private set; }
        public double FileProgress { get; private set; }

        /// <summary>Bytes per second of the current file so far.</summary>
        public int CPS { get; private set; }

        /// <summary>Set by a handler to stop the operation: the current file fails and no further file is transferred.</summary>
        public bool Cancel { get; set; }
    }
}
