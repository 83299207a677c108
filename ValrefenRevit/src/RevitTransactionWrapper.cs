/*
 * Extension methods on Document that run an Action or a Func<T> inside a Revit Transaction or
 * SubTransaction and return the method's result only if the commit succeeds. The public overloads
 * fill in defaults: an error message made of "Could not complete transaction:  " plus the name,
 * and the NewTransactionOrSubTransaction mode. They then reach one of two InvokeTransactionWrapper
 * methods, one with a failure handler and one without. Each wrapper picks the transaction kind
 * from the TransactionWrapper value and doc.IsModifiable, logs any exception and returns
 * default(T) in its place. TransactionFailureHandler is the failures preprocessor installed on new
 * transactions, and it deletes warnings during the commit.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Valrefen.Revit
{
    public static class RevitTransactionWrapper
    {
        /// <summary>
        /// DebuggerStepThrough makes the debugger step over these wrappers instead of into them, so
        /// stepping lands in the caller's own method.
        /// </summary>
        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method, string transactionName)
        {
            return InvokeTransaction(doc, method, transactionName,
                "Could not complete transaction:  " + transactionName);
        }

        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method,
            TransactionWrapper wrapper, string transactionName)
        {
            return InvokeTransaction(doc, method, wrapper, transactionName,
                "Could not complete transaction:  " + transactionName);
        }

        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method,
            string transactionName, string errorMessage)
        {
            return InvokeTransaction(doc, method,
                TransactionWrapper.NewTransactionOrSubTransaction, transactionName,
                errorMessage);
        }

        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method,
            TransactionWrapper wrapper, string transactionName, string errorMessage)
        {
            // Action overloads run with T = bool, so a committed run returns true, and a failed
            // start, failed commit or exception returns false.
            return InvokeTransactionWrapper<bool>(doc, method, wrapper, transactionName,
                errorMessage);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc,
            Func<T> method, string transactionName)
        {
            return InvokeTransaction(doc, method, transactionName,
                "Could not complete transaction:  " + transactionName);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc, Func<T> method,
            TransactionWrapper wrapper, string transactionName)
        {
            return InvokeTransaction(doc, method, wrapper, transactionName,
                "Could not complete transaction:  " + transactionName);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc,
            Func<T> method, string transactionName, string errorMessage)
        {
            return InvokeTransaction(doc, method, TransactionWrapper.NewTransactionOrSubTransaction,
                transactionName, errorMessage);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc,
            Func<T> method, TransactionWrapper wrapper, string transactionName,
            string errorMessage)
        {
            return InvokeTransactionWrapper<T>(doc, method, wrapper, transactionName,
                errorMessage);
        }

        [DebuggerStepThrough]
        private static T InvokeTransactionWrapper<T>(Document doc, object method,
            TransactionWrapper wrapper, string transactionName, string errorMessage)
        {
            try
            {
                // With the default mode, a call made inside an already open transaction finds
                // doc.IsModifiable true and runs in a SubTransaction; a call made outside one
                // finds it false and opens a new Transaction named transactionName.
                switch (wrapper)
                {
                    case TransactionWrapper.NewTransactionOrSubTransaction:
                        if (doc.IsModifiable)
                        {
                            return PerformSubTransaction<T>(doc, method);
                        }
                        else
                        {
                            return PerformTransaction<T>(doc, method, transactionName);
                        }
                    case TransactionWrapper.NewOrExistingTransaction:
                        if (doc.IsModifiable)
                        {
                            // On a modifiable document the method runs directly in the caller's
                            // open transaction, with no commit or rollback of its own.
                            return InvokeMethod<T>(method);
                        }
                        else
                        {
                            return PerformTransaction<T>(doc, method, transactionName);
                        }
                    case TransactionWrapper.NewTransaction:
                        // NewTransaction and NewSubTransaction ignore IsModifiable and always use
                        // the requested kind.
                        return PerformTransaction<T>(doc, method, transactionName);
                    case TransactionWrapper.NewSubTransaction:
                        return PerformSubTransaction<T>(doc, method);
                    default:
                        // Only a value outside the declared enum members lands here, and then the
                        // method never runs.
                        return default(T);
                }
            }
            catch (Exception ex)
            {
                // Exceptions from starting, running or committing are passed with errorMessage to
                // Log and not rethrown, so callers get default(T) (false, null or zero) instead of
                // an exception.
                ex.Log(errorMessage);
                return default(T);
            }
        }

        /// <summary>
        /// These overloads mirror the ones above, except that they carry a
        /// TransactionFailureHandler through to PerformTransaction.
        /// </summary>
        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method, string transactionName, TransactionFailureHandler failureHandler)
        {
            return InvokeTransaction(doc, method, transactionName,
                "Could not complete transaction:  " + transactionName, failureHandler);
        }

        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method,
            TransactionWrapper wrapper, string transactionName, TransactionFailureHandler failureHandler)
        {
            return InvokeTransaction(doc, method, wrapper, transactionName,
                "Could not complete transaction:  " + transactionName, failureHandler);
        }

        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method,
            string transactionName, string errorMessage, TransactionFailureHandler failureHandler)
        {
            return InvokeTransaction(doc, method,
                TransactionWrapper.NewTransactionOrSubTransaction, transactionName,
                errorMessage, failureHandler);
        }

        [DebuggerStepThrough]
        public static bool InvokeTransaction(this Document doc, Action method,
            TransactionWrapper wrapper, string transactionName, string errorMessage, TransactionFailureHandler failureHandler)
        {
            return InvokeTransactionWrapper<bool>(doc, method, wrapper, transactionName,
                errorMessage, failureHandler);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc,
            Func<T> method, string transactionName, TransactionFailureHandler failureHandler)
        {
            return InvokeTransaction(doc, method, transactionName,
                "Could not complete transaction:  " + transactionName, failureHandler);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc, Func<T> method,
            TransactionWrapper wrapper, string transactionName, TransactionFailureHandler failureHandler)
        {
            return InvokeTransaction(doc, method, wrapper, transactionName,
                "Could not complete transaction:  " + transactionName, failureHandler);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc,
            Func<T> method, string transactionName, string errorMessage, TransactionFailureHandler failureHandler)
        {
            return InvokeTransaction(doc, method, TransactionWrapper.NewTransactionOrSubTransaction,
                transactionName, errorMessage, failureHandler);
        }

        [DebuggerStepThrough]
        public static T InvokeTransaction<T>(this Document doc,
            Func<T> method, TransactionWrapper wrapper, string transactionName,
            string errorMessage, TransactionFailureHandler failureHandler)
        {
            return InvokeTransactionWrapper<T>(doc, method, wrapper, transactionName,
                errorMessage, failureHandler);
        }

        [DebuggerStepThrough]
        private static T InvokeTransactionWrapper<T>(Document doc, object method,
            TransactionWrapper wrapper, string transactionName, string errorMessage, TransactionFailureHandler failureHandler)
        {
            try
            {
                switch (wrapper)
                {
                    case TransactionWrapper.NewTransactionOrSubTransaction:
                        if (doc.IsModifiable)
                        {
                            // failureHandler is not passed to the sub-transaction or
                            // existing-transaction paths; it takes effect only when a new
                            // Transaction is opened.
                            return PerformSubTransaction<T>(doc, method);
                        }
                        else
                        {
                            return PerformTransaction<T>(doc, method, transactionName, failureHandler);
                        }
                    case TransactionWrapper.NewOrExistingTransaction:
                        if (doc.IsModifiable)
                        {
                            return InvokeMethod<T>(method);
                        }
                        else
                        {
                            return PerformTransaction<T>(doc, method, transactionName, failureHandler);
                        }
                    case TransactionWrapper.NewTransaction:
                        return PerformTransaction<T>(doc, method, transactionName, failureHandler);
                    case TransactionWrapper.NewSubTransaction:
                        return PerformSubTransaction<T>(doc, method);
                    default:
                        return default(T);
                }
            }
            catch (Exception ex)
            {
                ex.Log(errorMessage);
                return default(T);
            }
        }

        [DebuggerStepThrough]
        private static T PerformTransaction<T>(Document doc, object method,
            string transactionName)
        {
            using (Transaction transaction = new Transaction(doc, transactionName))
            {
                // If Start does not report Started, the method never runs and default(T) is
                // returned.
                if (transaction.Start() == TransactionStatus.Started)
                {
                    T t = InvokeMethod<T>(method);

                    // The result is returned only after a successful commit; on any other commit
                    // status it is discarded and default(T) returned, even though the method has
                    // already run.
                    if (transaction.Commit() == TransactionStatus.Committed)
                    {
                        return t;
                    }
                }
                return default(T);
            }
        }

        [DebuggerStepThrough]
        private static T PerformSubTransaction<T>(Document doc, object method)
        {
            // The sub-transaction is unnamed and nests inside the document's open transaction; it
            // is reached when the document is already modifiable or when NewSubTransaction is
            // asked for.
            using (SubTransaction transaction = new SubTransaction(doc))
            {
                if (transaction.Start() == TransactionStatus.Started)
                {
                    T t = InvokeMethod<T>(method);

                    if (transaction.Commit() == TransactionStatus.Committed)
                    {
                        return t;
                    }
                }
                return default(T);
            }
        }

        [DebuggerStepThrough]
        private static T PerformTransaction<T>(Document doc, object method,
            string transactionName, TransactionFailureHandler failureHandler)
        {
            using (Transaction transaction = new Transaction(doc, transactionName))
            {
                FailureHandlingOptions failOpt = transaction.GetFailureHandlingOptions();
                // When no handler is supplied, a default TransactionFailureHandler with no failure
                // id is installed, which deletes all warnings, so these overloads always suppress
                // warnings on commit.
                failOpt.SetFailuresPreprocessor(failureHandler ?? new TransactionFailureHandler());
                transaction.SetFailureHandlingOptions(failOpt);

                if (transaction.Start() == TransactionStatus.Started)
                {
                    T t = InvokeMethod<T>(method);

                    if (transaction.Commit() == TransactionStatus.Committed)
                    {
                        return t;
                    }
                }
                return default(T);
            }
        }

        [DebuggerStepThrough]
        private static T InvokeMethod<T>(object method)
        {
            // method holds either the Func<T> or the Action that a public overload received as an
            // object.
            if (method is Func<T>)
            {
                return ((Func<T>)method)();
            }
            ((Action)method)();
            // Boxing true and unboxing it as T works only when T is bool, which is the case for
            // every Action overload in this class.
            return (T)(object)(true);
        }

        /// <summary>
        /// Chooses how InvokeTransactionWrapper wraps the method; NewTransactionOrSubTransaction is
        /// the default used by the overloads that take no wrapper argument.
        /// </summary>
        public enum TransactionWrapper
        {
            /// <summary>
            /// Sub-transaction if the document is modifiable, otherwise a new named transaction.
            /// </summary>
            NewTransactionOrSubTransaction,
            /// <summary>
            /// The caller's transaction if the document is modifiable, otherwise a new named
            /// transaction.
            /// </summary>
            NewOrExistingTransaction,
            NewTransaction,
            /// <summary>
            /// Always a sub-transaction, whatever the document's state.
            /// </summary>
            NewSubTransaction
        }
    }

    /// <summary>
    /// Preprocesses a transaction's failures by deleting either all warnings or only the warnings
    /// of one failure definition before the commit continues.
    /// </summary>
    public class TransactionFailureHandler : IFailuresPreprocessor
    {
        /// <summary>
        /// A null value means every warning is deleted; otherwise only messages with this
        /// definition id are deleted.
        /// </summary>
        private FailureDefinitionId _failureType;

        public TransactionFailureHandler() : this(null)
        { }

        public TransactionFailureHandler(FailureDefinitionId failure)
        {
            _failureType = failure;
        }

        private FailureDefinitionId failureType
        {
            get { return _failureType; }
        }

        /// <summary>
        /// Always returns Continue after deleting, so the commit goes on with the remaining
        /// failures.
        /// </summary>
        public FailureProcessingResult PreprocessFailures(FailuresAccessor failuresAccessor)
        {
            DeleteWarnings(failuresAccessor);
            return FailureProcessingResult.Continue;
        }

        private void DeleteWarnings(FailuresAccessor failuresAccessor)
        {
            if (failureType == null)
            {
                // With no failure type set, every warning is removed in one call.
                failuresAccessor.DeleteAllWarnings();
            }
            else
            {
                IEnumerable<FailureMessageAccessor> failureMessages = failuresAccessor.GetFailureMessages();
                foreach (FailureMessageAccessor failureMessageAccessor in failureMessages)
                {
                    // Only messages whose definition id matches the stored one are deleted; all
                    // others stay for normal processing.
                    if (failureMessageAccessor.GetFailureDefinitionId() == failureType)
                    {
                        failuresAccessor.DeleteWarning(failureMessageAccessor);
                    }
                }
            }
        }
    }
}
