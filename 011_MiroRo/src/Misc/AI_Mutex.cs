using System;
using System.Threading;

namespace MiroRo.Misc
{
    /// <summary>
    /// <para>parallel ausführbare Programme müssen einen eindeutigen Namen haben bzw. eineindeutig anspeechbar sein.<br />Hier müssen im Key Global\ oder Local\ angesprochen werden.</para>
    /// </summary>
    /// <remarks>
    /// <para>bei Tests immer testen, dass kein Mutex blockiert bleibt: Event-Protokoll</para>
    /// <para>mitlaufende Programme aus Dubletten-Gründen per Taskmanager beendet blockieren die Mutex-Marke!!!</para>
    /// </remarks>
    public static class AI_Mutex
    {
        /// <summary>
        /// darf das mitlaufende Programm (noch) gestartet werden?
        /// </summary>
        /// <param name="mutexName">der eindeutige Programmname</param>
        /// <param name="isAsp">es handelt sich um eine ASP-Anwendung</param>
        /// <param name="GlobalMutex">gilt Asp und GlobalMutex=False dann wird bis ASPNet.4.0.30319.17929 bzw. NET-Framework.4.0.30319.17929 abgebrochen</param>
        /// <returns>die Namensregel: ok true/false</returns>
        public static bool istMutexAktiv(string mutexName, bool isAsp, bool GlobalMutex = true)
        {
            bool isCreated = false;
            Mutex systemMutex = null;
            string finalMutexName = mutexName;

            try
            {
                // The Global\ or Local\ prefix is added only for ASP applications. Other callers
                // must pass a name that is unique on their own.
                if (isAsp)
                {
                    if (GlobalMutex)
                    {
                        finalMutexName = "Global\\" + mutexName;
                    }

                    else
                    {
                        finalMutexName = "Local\\" + mutexName;
                    }
                }

                // The mutex is opened without taking ownership. isCreated is false when another
                // process already holds a mutex with this name.
                systemMutex = new Mutex(false, finalMutexName, out isCreated);
                systemMutex.InitializeLifetimeService();
                // Returns true when the name already exists, meaning another instance is running.
                return !isCreated;
            }


            catch
            {
                // If opening fails, for example with access denied, isCreated is still false, so
                // the result is true and counts as already running.
                return !isCreated;
            }

            finally
            {
                // A mutex created only by this check is closed again, so the check does not
                // reserve the name.
                if (isCreated)
                {
                    systemMutex.Close();
                    systemMutex.Dispose();
                }
            }
        }


        /// <summary>
        /// zu Beginn des zu steuernden Programms aufrufen
        /// </summary>
        /// <param name="mutexName">der eindeutige Programmname</param>
        /// <param name="isAsp">es handelt sich um eine ASP-Anwendung</param>
        /// <param name="GlobalMutex">gilt Asp und GlobalMutex=False dann wird bis ASPNet.4.0.30319.17929 bzw. NET-Framework.4.0.30319.17929 abgebrochen</param>
        /// <returns>auf die Namensregel: initialisierter Mutex bzw. null bei Namensdubletten</returns>
        public static Mutex mutexStarten(string mutexName, bool isAsp, bool GlobalMutex = true)
        {
            string finalMutexName = mutexName;
            bool newlyCreated = false;
            try
            {
                if (isAsp)
                {
                    if (GlobalMutex)
                    {
                        finalMutexName = "Global\\" + mutexName;
                    }

                    else
                    {
                        finalMutexName = "Local\\" + mutexName;
                    }
                }

                // The caller owns the mutex immediately and must keep the reference alive until
                // mutexBeenden. If the name already existed the mutex is closed and null is returned.
                Mutex newMutex = new Mutex(true, finalMutexName, out newlyCreated);
                if (!newlyCreated)
                {
                    newMutex.Close();
                    return null;
                }

                return newMutex;
            }

            catch
            {
                // A failure to create or open the mutex gives null as well.
                return null;
            }
        }

        /// <summary>
        /// nicht am ende vergessen, außer: der Applicationsname blockiert Mutex
        /// </summary>
        /// <param name="myMutex"></param>
        /// <returns>true: alles ok</returns>
        /// <remarks>Falls dieser Wert Null ist, gibt die Methode True zurück.</remarks>
        public static bool mutexBeenden(ref Mutex myMutex, int anzahlVersuche = 10)
        {
            int iErr = 0;
            try
            {
                if (myMutex != null)
                {
                    while (iErr < anzahlVersuche)
                    {
                        iErr++;
                        // ReleaseMutex throws unless the calling thread owns the mutex. The
                        // release must therefore happen on the thread that called mutexStarten.
                        myMutex.ReleaseMutex();
                        myMutex.Close();
                        myMutex.Dispose();
                        return true;
                    }

                    return false;
                }

                return true;
            }

            catch (ArgumentNullException)
            {
                return false;
            }

            catch (ArgumentException)
            {
                return false;
            }

            catch (WaitHandleCannotBeOpenedException)
            {
                // A null mutex, or one that cannot be opened, counts as success.
                return true;
            }

            catch (System.IO.IOException)
            {
                return false;
            }

            catch (UnauthorizedAccessException)
            {
                return false;
            }

            catch (ApplicationException)
            {
                myMutex.Close();
                return false;
            }

            finally
            {
                // The caller's reference is always cleared, even when releasing failed.
                myMutex = null;
            }
        }
    }
}
