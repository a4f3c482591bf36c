#!/usr/bin/python3
"""Stand-in for the GME-700 device, for trying and testing the updater; not the device's own
software. A small SSH server on 127.0.0.1 port 22 (run it as root) that:
- accepts password logins for the device's onshore and offshore accounts only;
- serves SFTP on this machine's own file system;
- runs each command through bash, with shims/ (sudo, reboot, python) first on PATH;
- answers a shell request with an interactive bash on a real pty;
- at each start, empties both device folders and lays an older firmware in them, and makes a
  new venv for what the device's shell installs, so that every start is a device due for the update.
"""
import asyncio, fcntl, os, pty, shutil, subprocess, termios, time, warnings
warnings.simplefilter("ignore")  # asyncssh warns on import about deprecated ciphers
import asyncssh

HERE = os.path.dirname(os.path.abspath(__file__))
# login: (password, device folder, which is the account's home)
ACCOUNTS = {"debian": ("temppwd", "/var/lib/cloud9"), "gme700": ("offshore700", "/home/gme700")}
OLD_FIRMWARE = 'GME700_id="A12345"\nversion="v1.8.5"\n'


class Device(asyncssh.SSHServer):
    def begin_auth(self, username):
        return True

    def password_auth_supported(self):
        return True

    def validate_password(self, username, password):
        return ACCOUNTS.get(username, (None,))[0] == password


def environment(home):
    return {"PATH": HERE + "/shims:/usr/sbin:/usr/bin:/sbin:/bin", "HOME": home, "TERM": "dumb"}


async def shell(process, home):
    master, slave = pty.openpty()
    bash = subprocess.Popen(["bash", "-i"], stdin=slave, stdout=slave, stderr=slave, cwd=home,
                            env=environment(home), start_new_session=True,
                            preexec_fn=lambda: fcntl.ioctl(0, termios.TIOCSCTTY, 0))
    os.close(slave)
    loop = asyncio.get_running_loop()
    ended = loop.create_future()

    def output():
        try:
            process.stdout.write(os.read(master, 4096))
        except OSError:  # bash has ended
            loop.remove_reader(master)
            ended.done() or ended.set_result(None)

    loop.add_reader(master, output)
    reading = asyncio.ensure_future(process.stdin.read(4096))
    try:
        while True:
            await asyncio.wait([reading, ended], return_when=asyncio.FIRST_COMPLETED)
            if ended.done() or not reading.result():
                break
            os.write(master, reading.result())
            reading = asyncio.ensure_future(process.stdin.read(4096))
    except (asyncssh.Error, OSError):
        pass
    reading.cancel()
    loop.remove_reader(master)
    bash.kill()
    bash.wait()
    os.close(master)
    process.exit(0)


async def session(process):
    home = ACCOUNTS[process.get_extra_info("username")][1]
    if process.command is None:
        return await shell(process, home)
    command = await asyncio.create_subprocess_exec(
        "bash", "-c", process.command, stdin=subprocess.DEVNULL, stdout=subprocess.PIPE,
        stderr=subprocess.PIPE, cwd=home, env=environment(home))
    out, err = await command.communicate()
    process.stdout.write(out)
    process.stderr.write(err)
    process.exit(command.returncode)


def main():
    for _, home in ACCOUNTS.values():
        shutil.rmtree(home, ignore_errors=True)
        os.makedirs(home)
        with open(os.path.join(home, "gme.py"), "w") as firmware:
            firmware.write(OLD_FIRMWARE)
    subprocess.run(["/usr/bin/python3", "-m", "venv", "--clear", "--without-pip",
                    "--system-site-packages", os.path.join(HERE, "venv")], check=True)
    loop = asyncio.new_event_loop()
    for wait in range(90):  # here the port stays taken for a minute after an earlier stand-in ends
        try:
            loop.run_until_complete(asyncssh.create_server(
                Device, "127.0.0.1", 22, server_host_keys=[asyncssh.generate_private_key("ssh-ed25519")],
                process_factory=session, encoding=None, line_editor=False, sftp_factory=True))
            break
        except OSError:
            time.sleep(1)
    else:
        raise SystemExit("127.0.0.1 port 22 is taken")
    print("GME-700 stand-in listening on 127.0.0.1:22", flush=True)
    loop.run_forever()


if __name__ == "__main__":
    main()
