# Stand-in for the mail server: an SMTP sink on 127.0.0.1 port 25 (the port that the program's SmtpClient
# uses), on Python's smtpd. It delivers nothing; it writes each message that it receives, as sent, into a
# file <n>.eml in the folder that EVR_SMTP_MAIL names (default /tmp/evreno-mail).
#   python3 stubs/smtp/smtp-sink.py
import asyncore, os, smtpd, time

FOLDER = os.environ.get("EVR_SMTP_MAIL", "/tmp/evreno-mail")


class Sink(smtpd.SMTPServer):
    def process_message(self, peer, mailfrom, rcpttos, data, **kwargs):
        with open(os.path.join(FOLDER, "%d.eml" % time.time_ns()), "wb") as message:
            message.write(data)


os.makedirs(FOLDER, exist_ok=True)
Sink(("127.0.0.1", 25), None)
asyncore.loop()
