using System;

using System.Security.AccessControl;
using System.IO;


namespace FilePermission
{
    public class clsFilePermission
    {
        /// <summary>
        /// Starts false in the constructor; when true, both checks show message boxes with the
        /// account, the file name and each matching rule's rights.
        /// </summary>
        private bool debugFlag;

        //　コンストラクタ
        public clsFilePermission()
        {
            debugFlag = false;
        }
        
        /// <summary>
        /// domain<<userName>>に対してのファイルのアクセス権限を確認する
        /// </summary>
        /// <param name="domainAccount"></param>
        /// <param name="fileName"></param>
        /// <returns>true：書込み可能、false：書込み不可</returns>
        public bool GetWritableByDomain(string domainAccount, string fileName)
        {
            //結果表示用
            bool Writable = false;

            if (debugFlag)
            {
                System.Windows.Forms.MessageBox.Show("account: " + domainAccount + "\n\nfileName :" + fileName);
            }

            // The bare catch turns every failure, such as a missing file or an ACL that cannot be
            // read, into false instead of an exception for the caller.
            try
            {
                //ファイルのセキュリティを取得する
                FileSecurity fs = File.GetAccessControl(fileName);

                //アクセス許可を取得する
                AuthorizationRuleCollection collection = fs.GetAccessRules(true, true, typeof(System.Security.Principal.NTAccount));

                // The result is true only if at least one rule names this account and every such
                // rule allows exactly FullControl. The first rule with any other rights, such as
                // Modify, or a Deny rule sets false and stops the loop. No matching rule leaves false.
                foreach (FileSystemAccessRule ace in collection)
                {
                    string domainUser = ace.IdentityReference.Value;

                    // The comparison ignores case, so the same domain and user written in another
                    // case still match.
                    if ((string.Compare(domainAccount, domainUser, true) == 0))
                    {
                        // Runs for every matching rule, whatever debugFlag is.
                        System.Console.WriteLine("{0}:{1}", ace.IdentityReference.Value, ace.FileSystemRights);

                        if (debugFlag)
                        {
                            System.Windows.Forms.MessageBox.Show(ace.IdentityReference.Value + ": " + ace.FileSystemRights);
                        }

                        FileSystemRights rights = ace.FileSystemRights;

                        // Example: an Allow FullControl rule followed by an inherited Allow
                        // ReadAndExecute rule for the same account gives false, because the second
                        // rule sets false and breaks the loop.
                        if (ace.AccessControlType == AccessControlType.Allow && rights == System.Security.AccessControl.FileSystemRights.FullControl)
                        {
                            Writable = true;
                        }
                        else
                        {
                            Writable = false;
                            break;
                        }

                    }
                }
            }
            catch
            {
                Writable = false;
            }

            return Writable;
        }

        /// <summary>
        /// domain<<userName>>のファイル読み取り権限を確認
        /// </summary>
        /// <param name="domainAccount"></param>
        /// <param name="fileName"></param>
        /// <returns>true：読み取り専用、false: 編集可能</returns>
        private bool GetWritableByDomainReadOnly(string domainAccount, string fileName)
        {
            //結果表示用
            bool readOnly = false;

            if (debugFlag)
            {
                System.Windows.Forms.MessageBox.Show("account: " + domainAccount + "\n\nfileName :" + fileName);
            }

            try
            {
                //ファイルのセキュリティを取得する
                FileSecurity fs = File.GetAccessControl(fileName);

                //アクセス許可を取得する
                AuthorizationRuleCollection collection = fs.GetAccessRules(true, true, typeof(System.Security.Principal.NTAccount));

                // The first matching rule whose rights are exactly Read sets true and stops the
                // loop. Rules with other rights set false but let the loop continue, so a later
                // Read rule can still make the result true.
                foreach (FileSystemAccessRule ace in collection)
                {
                    string domainUser = ace.IdentityReference.Value;

                    if ((string.Compare(domainAccount, domainUser, true) == 0))
                    {
                        System.Console.WriteLine("{0}:{1}", ace.IdentityReference.Value, ace.FileSystemRights);

                        if (debugFlag)
                        {
                            System.Windows.Forms.MessageBox.Show(ace.IdentityReference.Value + ": " + ace.FileSystemRights);
                        }

                        FileSystemRights rights = ace.FileSystemRights;

                        // Only the rights value is compared; the rule's Allow or Deny type is not.
                        // Rights that combine Read with any other flag are not equal to Read.
                        if (rights == System.Security.AccessControl.FileSystemRights.Read)
                        {
                            readOnly = true;
                            break;
                        }
                        else
                        {
                            readOnly = false;
                        }

                    }
                }
            }
            catch
            {
                readOnly = false;
            }

            return readOnly;
        }

        /// <summary>
        /// ファイル名から、ファイルの書き込みを確認。（1：書き込み権限あり、2：書き込み権限なし、3：読み取り権限のみ）
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns>1:編集可能、2：編集不能、3：読み取り専用</returns>
        public int GetWritableByFileName(string fileName)
        {
            // Full control is tested first, so a file that would pass both checks returns 1.
            // Example: with only an Allow Modify rule for the current user, the first check is
            // false, Modify is not Read, and the result is 2.
            if (GetWritableByDomain(System.Environment.UserDomainName + "\\" + System.Environment.UserName, fileName))
            {
                return 1;
            }
            else if (GetWritableByDomainReadOnly(System.Environment.UserDomainName + "\\" + System.Environment.UserName, fileName))
            {
                return 3;
            }
            else
            {
                return 2;
            }
        }

        /// <summary>
        /// ユーザープロファイル名とファイル名から、ファイルの書き込みを確認
        /// </summary>
        /// <param name="userName"></param>
        /// <param name="fileName"></param>
        /// <returns>true：編集可能、false：編集不能</returns>
        public bool GetWritableByUserFile(string userName, string fileName)
        {
            // The domain comes from the current process environment, so userName is treated as an
            // account in the caller's own domain.
            return GetWritableByDomain(System.Environment.UserDomainName + "\\" + userName, fileName);
        }

        /// <summary>
        /// デバック表示モード設定
        /// </summary>
        /// <param name="flg">true:表示　false:非表示</param>
        public void SetDebug(bool flg)
        {
            // Only calls made after this one are affected.
            debugFlag = flg;
        }
    }
}
