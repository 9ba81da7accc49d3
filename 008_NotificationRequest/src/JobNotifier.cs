/*
 * Reads the row for job 2, registers a change notification that routes to a Service Broker
 * service, then blocks until a message arrives on a queue and prints it. Main creates an instance,
 * and InstanceMain drives the sequence over the shared connection. It opens the connection, calls
 * GetJobs, closes the reader, calls WaitForChanges, then disposes the connection. The reader must
 * be closed before the receive command runs on the same connection.
 */
using System;
using System.Data.SqlClient;
using System.Data.Sql;

namespace NotificationRequest
{
    class JobNotifier
    {
        SqlConnection conn =
            new SqlConnection("server=.;integrated security=sspi;database=AdventureWorks");
        SqlDataReader rdr = null;


        [STAThread]
        static void Main(string[] args)
        {
            JobNotifier user = new JobNotifier();
            user.InstanceMain();
        }

        private void InstanceMain()
        {
            conn.Open();

            rdr = GetJobs(2);

            // We're done with this SqlDataReader and can call its Close method.
            // The connection stays open for the receive below.
            if (rdr != null)
            {
                rdr.Close();

                // Block until a notification message arrives.
                WaitForChanges();
            }


            conn.Dispose();

        }

        public SqlDataReader GetJobs(int JobId)
        {
            try
            {
                SqlCommand cmd =
                    new SqlCommand(
                    "Select job_id, job_desc from dbo.newjobs where job_id = @id",
                    conn);
                cmd.Parameters.AddWithValue("@id", JobId);
                SqlNotificationRequest notifyrequest = new SqlNotificationRequest();
                // A new GUID string tags this subscription, so its notification message can be
                // told apart from others.
                notifyrequest.UserData = Guid.NewGuid().ToString();
                notifyrequest.Options = "Service=MyService";
                notifyrequest.Timeout = 0;
                cmd.Notification = notifyrequest;


                // The notification request is sent to the server when this command executes,
                // together with the query.
                rdr = cmd.ExecuteReader();
                while (rdr.Read()) Console.WriteLine(rdr[0]);
                Console.WriteLine("after execute reader");
            }
            catch (Exception ex)
            {
                // Display the error message.
                Console.WriteLine(ex.Message);
            }
            // This returns the shared field. If ExecuteReader threw on the first call, the field
            // is still null, so InstanceMain skips waiting.
            return rdr;
        }

        public void WaitForChanges()
        {
            SqlCommand cmd = new SqlCommand("WAITFOR (Receive convert(xml,message_body) from notificationqueue)", conn);
            // Zero removes the client-side timeout, so the blocking receive can wait indefinitely.
            cmd.CommandTimeout = 0;

            // Receive a message from the queue.
            // The WAITFOR statement waits until a message arrives.
            Object output = cmd.ExecuteScalar();
            Console.WriteLine(output.GetType().ToString());
            Console.WriteLine(output.ToString());
        }

    }
}
